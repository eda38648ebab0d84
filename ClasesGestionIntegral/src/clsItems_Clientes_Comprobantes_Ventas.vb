' Queries the items_clientes_comprobantes_ventas table: the highest item id, and one customer's
' items as a DataSet with Spanish column captions. Each method opens a new module-level
' conPostgreSQL and closes it before returning.
Imports ClasesConexionGestionIntegral

Public Class clsItems_Clientes_Comprobantes_Ventas
    Private query As String
    Private util As New clsUtilidades

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The quoted alias keeps the mixed-case key that getCampo("idICCV") reads.
        query = "SELECT MAX(id_item_cliente_comprobante_venta) AS ""idICCV"" FROM items_clientes_comprobantes_ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idICCV")
    End Function


    Public Function getItemsClientesComprobantesVentas_DataSet(idCliente As Long, Optional boolTraerSoloPrimero As Boolean = False) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_item_cliente_comprobante_venta AS ""ID"", "
        query &= "can_item_cliente_comprobante_venta AS ""Cantidad"", "
        query &= "porc_iva_item_cliente_comprobante_venta AS ""IVA"", "
        query &= "imp_neto_item_cliente_comprobante_venta AS ""Neto"", "
        query &= "fec_caducidad_item_cliente_comprobante_venta AS ""Caducidad"" "
        query &= "FROM items_clientes_comprobantes_ventas "
        query &= "WHERE fk_id_cliente = " & idCliente & " "

        ' With the flag set, ordering by id ascending and applying LIMIT 1 returns only the
        ' customer's item with the lowest id; without it, rows come back in no guaranteed order.
        If boolTraerSoloPrimero = True Then 'Para un SELECT TOP 1 en MySQL (Bien ORDER BY y luego LIMIT para Postgres)
            query &= "ORDER BY id_item_cliente_comprobante_venta ASC "
            query &= "LIMIT 1 "
        End If

        getItemsClientesComprobantesVentas_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()
    End Function


End Class
