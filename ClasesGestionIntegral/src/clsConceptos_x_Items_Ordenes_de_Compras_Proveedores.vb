''' <summary>
''' Reads the links between item concepts and concept descriptions, as a DataSet or through
''' row-navigation helpers, and fetches the highest link identifier. Every member works through
''' conPostgreSQL, which is not a field of this class and is also reassigned by the classes above.
''' The navigation helpers therefore act on whatever query last ran on it. Each query method opens a
''' new connection, runs its query and closes the connection before returning.
''' </summary>
Public Class clsConceptos_x_Items_Ordenes_de_Compras_Proveedores
    Private query As String

    Public Sub New()

    End Sub

    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_concepto_x_item_orden_de_compra_proveedor) AS ""idConcepto_x_item_orden_de_compra_proveedor"" " &
                "FROM Conceptos_x_Items_Ordenes_de_Compras_Proveedores"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The name passed to getCampo must match the quoted alias in the query, including its
        ' case.
        Return conPostgreSQL.getCampo("idConcepto_x_item_orden_de_compra_proveedor")
    End Function

    Public Function getConceptos_x_Items_Ordenes_de_Compras_Proveedores_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT cioc.id_concepto_x_item_orden_de_compra_proveedor, " &
                "cioc.fk_id_concepto_orden_de_compra_proveedor, " &
                "cioc.fk_id_item_orden_de_compra_proveedor, " &
                "coc.des_concepto_orden_de_compra_proveedor " &
                "FROM Conceptos_x_Items_Ordenes_de_Compras_Proveedores AS cioc, " &
                "Conceptos_Ordenes_de_Compras_Proveedores AS coc " &
                "WHERE cioc.fk_id_concepto_orden_de_compra_proveedor = coc.id_concepto_orden_de_compra_proveedor "
        Dim dt As DataSet
        dt = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return dt
    End Function

    ''' <summary>
    ''' Reads from the current row of the latest result loaded into conPostgreSQL, so a query
    ''' returning this column must run first.
    ''' </summary>
    Public Function getid_concepto_x_item_orden_de_compra_proveedor() As Long
        Return CLng(conPostgreSQL.getCampo("id_concepto_x_item_orden_de_compra_proveedor"))
    End Function

    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
End Class
