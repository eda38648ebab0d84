''' <summary>
''' Gives table-wide reads of Productos_x_Items_Remitos_Transito: the highest link id, a DataSet of
''' every link joined to its product description and code, and navigation over the shared
''' conPostgreSQL object. The navigation methods and getid_producto_x_item_remito_transito read the
''' result that object holds at the time. That result changes whenever any of these classes runs
''' another query.
''' </summary>
Public Class clsProductos_x_Items_Remitos_Transito

    Private query As String

#Region "MaximoValor"
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The alias idProducto_x_item_remito_transito must match the name passed to getCampo two
        ' lines below; on an empty table MAX returns a single row holding NULL.
        Me.query = "SELECT MAX(id_producto_x_item_remito_transito) AS idProducto_x_item_remito_transito FROM Productos_x_Items_Remitos_Transito"
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("idProducto_x_item_remito_transito")
    End Function
#End Region

#Region "Listado"
    Public Function getProductos_x_Items_Remitos_Transito_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT pirt.id_producto_x_item_remito_transito, "
        Me.query += "pirt.fk_id_producto, "
        Me.query += "pirt.fk_id_item_remito_transito, "
        Me.query += "p.des_producto, "
        Me.query += "p.cod_producto "
        Me.query += "FROM Productos_x_Items_Remitos_Transito AS pirt, "
        Me.query += "Productos AS p "
        ' Links whose product id has no row in Productos are left out of the DataSet.
        Me.query += "WHERE pirt.fk_id_producto = p.id_producto "
        getProductos_x_Items_Remitos_Transito_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
    End Function
#End Region

#Region "getter"
    Public Function getid_producto_x_item_remito_transito() As Long
        getid_producto_x_item_remito_transito = conPostgreSQL.getCampo("id_producto_x_item_remito_transito")
    End Function
#End Region

#Region "Funciones de navegacion"
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
#End Region

End Class
