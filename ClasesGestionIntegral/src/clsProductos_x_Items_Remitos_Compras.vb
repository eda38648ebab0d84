''' <summary>
''' Reads the productos_x_items_remitos_compras link table, which ties purchase delivery-note items
''' to products, joined with productos for description and code.
''' getProductos_x_Items_Remitos_Compras loads the rows into conPostgreSQL. siguiente, primero,
''' estaVacio, CantidadRegistros and getid_producto_x_item_remito_compra then walk that result, so
''' they must follow a load, and they see whatever query last replaced conPostgreSQL. The DataSet
''' method returns the same join without touching that cursor's position.
''' </summary>
Public Class clsProductos_x_Items_Remitos_Compras
    Private query As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the highest id. On an empty table, MAX still yields one row, holding NULL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_producto_x_item_remito_compra) AS idProducto_x_item_remito_compra FROM Productos_x_Items_Remitos_Compras"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idProducto_x_item_remito_compra")
    End Function

    ''' <summary>
    ''' Fills conPostgreSQL with the join and returns nothing; the rows are read afterwards through
    ''' the cursor methods below.
    ''' </summary>
    Public Sub getProductos_x_Items_Remitos_Compras()
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pirc.id_producto_x_item_remito_compra, "
        query &= "pirc.fk_id_producto, "
        query &= "pirc.fk_id_item_remito_compra, "
        query &= "p.des_producto, "
        query &= "p.cod_producto "
        query &= "FROM Productos_x_Items_Remitos_Compras AS pirc, "
        query &= "Productos AS p "
        query &= "WHERE pirc.fk_id_producto = p.id_producto "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
    End Sub
    Public Function getProductos_x_Items_Remitos_Compras_DataSet() As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pirc.id_producto_x_item_remito_compra, "
        query &= "pirc.fk_id_producto, "
        query &= "pirc.fk_id_item_remito_compra, "
        query &= "p.des_producto, "
        query &= "p.cod_producto "
        query &= "FROM Productos_x_Items_Remitos_Compras AS pirc, "
        query &= "Productos AS p "
        query &= "WHERE pirc.fk_id_producto = p.id_producto "

        Dim dsProductos_x_Items_Remitos_Compras As DataSet
        dsProductos_x_Items_Remitos_Compras = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return dsProductos_x_Items_Remitos_Compras
    End Function

    ''' <summary>
    ''' Reads the current row of the last loaded result; CLng fails if that field cannot be
    ''' converted to a number.
    ''' </summary>
    Public Function getid_producto_x_item_remito_compra() As Long
        Return CLng(conPostgreSQL.getCampo("id_producto_x_item_remito_compra"))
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
