' Reads the table that links sales concepts to items of customer sales vouchers. One method
' returns the highest link id, and another returns every link joined with its concept description
' as a DataSet. Each query method replaces the shared conPostgreSQL object with a fresh
' connection. Because of that, the navigation methods below act on whatever result the most recent
' assignment of conPostgreSQL left behind.
Imports ClasesConexionGestionIntegral

Public Class clsConceptos_x_Items_Clientes_Comprobantes_Ventas

    Dim query As String

#Region "Contador-Actualizar"

    Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_concepto_x_item_cliente_comprobante_venta) AS ""idCICCV"" FROM conceptos_x_items_clientes_comprobantes_ventas"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        ' The value is read through getCampo after closeConection has run, so it comes from the
        ' result kept in the conPostgreSQL object.
        MaximoValor = conPostgreSQL.getCampo("idCICCV")
    End Function

#End Region

#Region "Select"

    Sub New()

    End Sub

    Function getConceptos_x_Items_Clientes_Comprobantes_Ventas_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ciccv.id_concepto_x_item_cliente_comprobante_venta, "
        query = query + "ciccv.fk_id_concepto_venta, "
        query = query + "ciccv.fk_id_item_cliente_comprobante_venta, "
        query = query + "cv.des_concepto_venta "
        query = query + "FROM conceptos_x_items_clientes_comprobantes_ventas AS ciccv, "
        query = query + "Conceptos_Ventas AS cv "
        ' This is an implicit inner join, so a link whose concept id has no row in
        ' Conceptos_Ventas is left out. There is no ORDER BY, so row order is not fixed.
        query = query + "WHERE ciccv.fk_id_concepto_venta = cv.id_concepto_venta "

        getConceptos_x_Items_Clientes_Comprobantes_Ventas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

#End Region

#Region "Manejo de DataSet"

    ''' <summary>
    ''' None of these methods opens a connection; they only forward to the conPostgreSQL object set
    ''' by the latest query.
    ''' </summary>
    Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
