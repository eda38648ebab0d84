' Reads the links between products and supplier purchase-order items through conPostgreSQL.
' MaximoValor fetches the highest link id, and the DataSet method returns every link with its
' product description. The remaining methods move through and count the result conPostgreSQL
' currently holds.
Imports ClasesConexionGestionIntegral

Public Class clsProductos_x_Items_Ordenes_de_Compras_Proveedores
    Dim query As String

    ''' <summary>
    ''' Returns getCampo's value unconverted, read after closeConection. The alias repeats the
    ''' column name so the lookup matches it.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_producto_x_item_orden_de_compra_proveedor) AS id_Producto_x_item_orden_de_compra_proveedor FROM Productos_x_Items_Ordenes_de_Compras_Proveedores"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        MaximoValor = conPostgreSQL.getCampo("id_Producto_x_item_orden_de_compra_proveedor")
    End Function

    ''' <summary>
    ''' Returns links only where the product id matches a Productos row.
    ''' </summary>
    Public Function getProductos_x_Items_Ordenes_de_Compras_Proveedores_DataSet() As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mpioc.id_producto_x_item_orden_de_compra_proveedor, "
        query &= "mpioc.fk_id_producto, "
        query &= "mpioc.fk_id_item_orden_de_compra_proveedor, "
        query &= "mp.des_producto "
        query &= "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores AS mpioc, "
        query &= "Productos AS mp "
        query &= "WHERE mpioc.fk_id_producto = mp.id_Producto "
        getProductos_x_Items_Ordenes_de_Compras_Proveedores_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' This and the wrappers below act on the result from conPostgreSQL's most recent query. After
    ''' MaximoValor that result is the single MAX row.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

    

End Class
