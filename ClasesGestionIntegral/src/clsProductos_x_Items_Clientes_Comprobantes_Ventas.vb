' Queries the product-to-item link table for one client.
' getProductos_x_Items_Clientes_Comprobantes_Ventas_DataSet joins each link with its item, which
' supplies the VAT percentage, and with its product, which supplies the code and description,
' keeping only items whose client matches. The id getter and the cursor methods delegate to the
' result conPostgreSQL currently holds, so they follow the most recent query run through it.
Imports ClasesConexionGestionIntegral
Public Class clsProductos_x_Items_Clientes_Comprobantes_Ventas

    Private query As String

    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The alias is quoted so PostgreSQL keeps its mixed case. Unquoted, it would be folded to
        ' idpiccv, unlike the name passed to getCampo.
        query = "SELECT MAX(id_producto_x_item_cliente_comprobante_venta) AS ""idPICCV"" FROM Productos_x_Items_Clientes_Comprobantes_Ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idPICCV")
    End Function

    Public Function getProductos_x_Items_Clientes_Comprobantes_Ventas_DataSet(ByVal IDCliente As Int64) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT picv.id_producto_x_item_cliente_comprobante_venta, "
        query &= "picv.fk_id_producto, "
        query &= "picv.fk_id_item_cliente_comprobante_venta, "
        query &= "iccv.porc_iva_item_cliente_comprobante_venta, "
        query &= "p.des_producto, "
        query &= "p.cod_producto "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas AS picv, "
        query &= "Items_Clientes_Comprobantes_Ventas AS iccv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND picv.fk_id_item_cliente_comprobante_venta = iccv.id_item_cliente_comprobante_venta "
        ' The inner joins leave out other clients' items and any link whose item or product row is
        ' missing.
        query &= "AND iccv.fk_id_cliente = " & IDCliente & " "

        getProductos_x_Items_Clientes_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getid_producto_x_item_cliente_comprobante_venta() As Int64
        getid_producto_x_item_cliente_comprobante_venta = CLng(conPostgreSQL.getCampo("id_producto_x_item_cliente_comprobante_venta"))
    End Function

    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Int64
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
