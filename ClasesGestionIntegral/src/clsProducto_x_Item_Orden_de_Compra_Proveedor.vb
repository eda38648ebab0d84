''' <summary>
''' Keeps one link between a product and a supplier purchase-order item in private string fields,
''' and moves it to and from the Productos_x_Items_Ordenes_de_Compras_Proveedores table. Setters run
''' CLng before storing, so non-numeric text throws when it is set, and the save converts both keys
''' again to build the INSERT while the table assigns the id. Loading by link id fills all four
''' fields; the per-item existence check fills only the two keys when a row is found. Each database
''' method creates its own conPostgreSQL connection and closes it after the statement runs.
''' </summary>
Public Class clsProducto_x_Item_Orden_de_Compra_Proveedor

    Dim util As New clsUtilidades
    Private MensajedeError As String
    Dim query As String
    Dim v_id_producto_x_item_orden_de_compra_proveedor As String
    Dim v_fk_id_item_orden_de_compra_proveedor As String
    Dim v_fk_id_producto As String
    Dim v_des_producto As String

    ''' <summary>
    ''' Only the three id fields are reset, and v_des_producto keeps its previous value. After this,
    ''' the Long getters throw until values are set or loaded, because converting "" to Long fails.
    ''' </summary>
    Sub nuevoProducto_x_Item_Orden_de_Compra_Proveedor()

        v_id_producto_x_item_orden_de_compra_proveedor = ""
        v_fk_id_producto = ""
        v_fk_id_item_orden_de_compra_proveedor = ""

    End Sub

    Public Function guardarProducto_x_Item_Orden_de_Compra_Proveedor() As Boolean

        query = "INSERT INTO Productos_x_Items_Ordenes_de_Compras_Proveedores "
        query = query + "(fk_id_producto, "
        query = query + "fk_id_item_orden_de_compra_proveedor) "
        ' CLng throws on an empty field, so after the reset above both setters must be called
        ' before saving.
        query = query + "VALUES (" & CLng(v_fk_id_producto) & ", "
        query = query & CLng(v_fk_id_item_orden_de_compra_proveedor) & ") "

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Returns whatever insercion reports; the id of the new row is not read back here.
        guardarProducto_x_Item_Orden_de_Compra_Proveedor = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Sub limpiarMensajedeError()

        Me.MensajedeError = ""

    End Sub


    Sub setfk_id_producto(ByVal fk_id_producto As String)

        ' The text is stored as the Long's text, so "007" becomes 7 and is kept as "7".
        v_fk_id_producto = CLng(fk_id_producto)

    End Sub

    Sub setfk_id_item_orden_de_compra_proveedor(ByVal fk_id_item_orden_de_compra_proveedor As String)

        v_fk_id_item_orden_de_compra_proveedor = CLng(fk_id_item_orden_de_compra_proveedor)

    End Sub

    Sub getProducto_x_Item_Orden_de_Compra_Proveedor(ByVal id_producto_x_item_orden_de_compra_proveedor As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mpioc.id_producto_x_item_orden_de_compra_proveedor, "
        query = query + "mpioc.fk_id_producto, "
        query = query + "mpioc.fk_id_item_orden_de_compra_proveedor, "
        query = query + "mp.des_producto "
        query = query + "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores AS mpioc, "
        query = query + "Productos AS mp "
        query = query + "WHERE mpioc.fk_id_producto = mp.id_producto "
        query = query + "AND mpioc.id_producto_x_item_orden_de_compra_proveedor = " & id_producto_x_item_orden_de_compra_proveedor & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The values are read after the connection is closed, from the result left in
        ' conPostgreSQL.
        v_id_producto_x_item_orden_de_compra_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_orden_de_compra_proveedor"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_orden_de_compra_proveedor"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))

    End Sub

    ''' <summary>
    ''' There is no ORDER BY, so when an item has several linked products, which description is
    ''' returned is not fixed.
    ''' </summary>
    Function getDes_Producto_x_Item_Orden_de_Compra_Proveedor(ByVal id_item_orden_de_compra_proveedor As Long) As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "mp.des_producto "
        query = query + "AS ""Detalle"" "
        query = query + "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores AS mpioc, "
        query = query + "Productos AS mp "
        query = query + "WHERE mpioc.fk_id_producto = mp.id_producto "
        query = query + "AND mpioc.fk_id_item_orden_de_compra_proveedor = " & id_item_orden_de_compra_proveedor & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        getDes_Producto_x_Item_Orden_de_Compra_Proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))

    End Function

    Function getidProducto_x_Item_Orden_Compra(ByVal id_item_orden_de_compra_proveedor As Long) As Long

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "p.id_producto "
        query = query + "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores AS mpioc, "
        query = query + "Productos AS p "
        query = query + "WHERE mpioc.fk_id_producto = p.id_producto "
        query = query + "AND mpioc.fk_id_item_orden_de_compra_proveedor = " & id_item_orden_de_compra_proveedor & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The value from obtenerValorNoNulo is converted implicitly to the Long return type.
        getidProducto_x_Item_Orden_Compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))

    End Function

    ''' <summary>
    ''' These getters convert the string fields to Long implicitly, so they depend on a prior load,
    ''' set or existence check having filled the fields.
    ''' </summary>
    Function getid_producto_x_item_orden_de_compra_proveedor() As Long

        getid_producto_x_item_orden_de_compra_proveedor = v_id_producto_x_item_orden_de_compra_proveedor

    End Function

    Function getdes_producto() As String

        getdes_producto = v_des_producto

    End Function

    Function getfk_id_producto() As Long

        getfk_id_producto = v_fk_id_producto

    End Function

    Function getfk_id_item_orden_de_compra_proveedor() As Long

        getfk_id_item_orden_de_compra_proveedor = v_fk_id_item_orden_de_compra_proveedor

    End Function

    ''' <summary>
    ''' Deletes every link of the given item, not a single link by its own id.
    ''' </summary>
    Function eliminarProducto_x_Item_Orden_de_Compra_Proveedor(ByVal idItem_orden_de_compra_proveedor As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query + "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores "
        query = query + "WHERE (fk_id_item_orden_de_compra_proveedor = " & idItem_orden_de_compra_proveedor & ") "

        eliminarProducto_x_Item_Orden_de_Compra_Proveedor = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True when at least one purchase-order item links this product; no fields are
    ''' changed.
    ''' </summary>
    Function existeProducto_en_Item_Orden_de_Compra_Proveedor(ByVal idProducto As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query + "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores "
        query = query + "WHERE (fk_id_producto = " & idProducto & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            conPostgreSQL.closeConection()
            existeProducto_en_Item_Orden_de_Compra_Proveedor = False
        Else
            conPostgreSQL.closeConection()
            existeProducto_en_Item_Orden_de_Compra_Proveedor = True
        End If

    End Function

    ''' <summary>
    ''' Unlike the product check above, a match also overwrites the two key fields with values from
    ''' the result row, so a later save or a getter uses them.
    ''' </summary>
    Function existeProducto_x_Item_Orden_de_Compra(ByVal idItemOC As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query + "FROM Productos_x_Items_Ordenes_de_Compras_Proveedores "
        query = query + "WHERE (fk_id_item_orden_de_compra_proveedor = " & idItemOC & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeProducto_x_Item_Orden_de_Compra = False
        Else
            existeProducto_x_Item_Orden_de_Compra = True
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_orden_de_compra_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_orden_de_compra_proveedor"))
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
