' Queries over the item/variable-concept link table as a whole: its highest id, and a DataSet that
' joins each link to its item for the VAT percentage and to its concept for the description and
' net amount. siguiente, estaVacio, primero and CantidadRegistros delegate to the module-level
' conPostgreSQL. They therefore reflect the last query run through it.
Imports ClasesConexionGestionIntegral

Public Class clsConceptos_Variables_x_Items_Clientes_Comprobantes_Ventas
    Private query As String


    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The quoted alias keeps the mixed-case key that getCampo("idCICCV") looks up.
        query = "SELECT MAX(id_concepto_variable_x_item_cliente_comprobante_venta) AS ""idCICCV"" FROM Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idCICCV")
    End Function

    'Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas_DataSet
    Public Function getConceptos_Variables_x_Items_Clientes_Comprobantes_Ventas_DataSet(Optional IDConceptoVentaVariable As Long = 0, Optional IDCliente As Long = 0) As DataSet
        ' Both filters are optional, and 0 means no filter. E.g. IDCliente = 5 with
        ' IDConceptoVentaVariable = 0 appends only AND iccv.fk_id_cliente = 5, returning every
        ' link on that customer's items.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ciccv.id_concepto_variable_x_item_cliente_comprobante_venta, "
        query &= "ciccv.fk_id_concepto_venta_variable, "
        query &= "ciccv.fk_id_item_cliente_comprobante_venta, "
        query &= "cv.des_concepto_venta_variable, "
        query &= "cv.imp_neto_concepto_venta_variable, "
        query &= "iccv.porc_iva_item_cliente_comprobante_venta "
        query &= "FROM Conceptos_Variables_x_Items_Clientes_Comprobantes_Ventas AS ciccv, "
        query &= "Items_Clientes_Comprobantes_Ventas AS iccv, "
        query &= "Conceptos_Ventas_Variables AS cv "
        query &= "WHERE ciccv.fk_id_concepto_venta_variable = cv.id_concepto_venta_variable "
        ' Ties each link to its item, so porc_iva_item_cliente_comprobante_venta and the customer
        ' filter come from the item row.
        query &= "AND iccv.id_item_cliente_comprobante_venta = ciccv.fk_id_item_cliente_comprobante_venta "
        If IDCliente <> 0 Then
            query &= "AND iccv.fk_id_cliente = " & IDCliente & " "
        End If
        If IDConceptoVentaVariable <> 0 Then
            query &= "AND ciccv.fk_id_concepto_venta_variable = " & IDConceptoVentaVariable & " "
        End If
        getConceptos_Variables_x_Items_Clientes_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
