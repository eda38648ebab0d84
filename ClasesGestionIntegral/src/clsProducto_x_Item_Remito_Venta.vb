' Keeps one link between a product, a sales delivery-note item and an optional order, and moves it
' to and from the Productos_x_Items_Remitos_Ventas table. Setters fill the string fields, and
' guardarProducto_x_Item_Remito_Venta builds an INSERT from them. getProducto_x_Item_Remito_Venta
' and existeProducto_x_Item_Remito_Venta load the fields back for the getters. Every database
' method puts a new clsConectarPostgreSQL into the shared conPostgreSQL, opens it, runs the SQL
' and closes it. The select methods then read their columns from conPostgreSQL after the close.
Imports ClasesConexionGestionIntegral

Public Class clsProducto_x_Item_Remito_Venta
    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    'Variables
    Dim v_id_producto_x_item_remito_venta As String
    Dim v_fk_id_item_remito_venta As String
    Dim v_fk_id_producto As String
    Dim v_des_producto As String
    Dim v_cod_producto As String
    Dim v_fk_id_pedido As String

    ''' <summary>
    ''' Resets the state before a new link is built. The pedido becomes "0", which
    ''' guardarProducto_x_Item_Remito_Venta writes as NULL. The other ids become empty, so
    ''' setfk_id_producto and setfk_id_item_remito_venta must run before saving, or CLng("") raises
    ''' an error there.
    ''' </summary>
    Sub nuevoProducto_x_Item_Remito_Venta()
        v_fk_id_pedido = "0"
        v_id_producto_x_item_remito_venta = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_remito_venta = ""
        v_cod_producto = ""
    End Sub

    ''' <summary>
    ''' Builds the statement by joining the numbers into the SQL text. For example, producto 15,
    ''' pedido 0 and item 42 give "VALUES (15, Null, 42)", while pedido 7 gives "VALUES (15, 7,
    ''' 42)". The Boolean comes straight from conPostgreSQL.insercion.
    ''' </summary>
    Function guardarProducto_x_Item_Remito_Venta() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO Productos_x_Items_Remitos_Ventas "
        query += "(fk_id_producto, "
        query += "fk_id_pedido, "
        query += "fk_id_item_remito_venta) "
        query += "VALUES (" & CLng(v_fk_id_producto) & ", "
        ' A zero pedido means the link has no order, so the column is stored as NULL rather than
        ' 0.
        If CLng(v_fk_id_pedido) = 0 Then
            query += "Null, "
        Else
            query += CLng(v_fk_id_pedido) & ", "
        End If
        query += CLng(v_fk_id_item_remito_venta) & ") "
        conPostgreSQL.openConection("")
        guardarProducto_x_Item_Remito_Venta = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CLng converts the text and the result is stored back as a string. So " 007" is kept as "7",
    ''' a fraction is rounded, and text that is not numeric throws InvalidCastException.
    ''' </summary>
    Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    Sub setfk_id_item_remito_venta(ByVal fk_id_item_remito_venta As String)
        v_fk_id_item_remito_venta = CLng(fk_id_item_remito_venta)
    End Sub

    Sub setfk_id_pedido(ByVal fk_id_pedido As String)
        v_fk_id_pedido = CLng(fk_id_pedido)
    End Sub

    ''' <summary>
    ''' Loads the link with this id, joined to Productos for the product description, into the
    ''' fields.
    ''' </summary>
    Sub getProducto_x_Item_Remito_Venta(ByVal id_producto_x_item_remito_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pirv.id_producto_x_item_remito_venta, "
        query += "pirv.fk_id_producto, "
        query += "pirv.fk_id_pedido, "
        query += "pirv.fk_id_item_remito_venta, "
        query += "p.des_producto "
        query += "FROM Productos_x_Items_Remitos_Ventas AS pirv, "
        query += "Productos AS p "
        query += "WHERE pirv.fk_id_producto = p.id_producto "
        query += "AND pirv.id_producto_x_item_remito_venta = " & id_producto_x_item_remito_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The pedido goes through obtenerNumeroNoNulo rather than the text helper, because
        ' guardarProducto_x_Item_Remito_Venta may have stored it as NULL.
        v_id_producto_x_item_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_remito_venta"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_venta"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        v_fk_id_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_pedido"))
    End Sub

    ''' <summary>
    ''' Looks up the product linked to a delivery-note item and returns its description and code
    ''' joined by " - ", such as "Tornillo - T01".
    ''' </summary>
    Function getdes_producto_y_cod_producto_x_Item_Remito_Venta(ByVal id_item_remito_venta As Long) As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "p.cod_producto, "
        query += "p.des_producto "
        query += "FROM Productos_x_Items_Remitos_Ventas AS pirv, "
        query += "Productos AS p "
        query += "WHERE pirv.fk_id_producto = p.id_producto "
        query += "AND pirv.fk_id_item_remito_venta = " & id_item_remito_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto")) & " - " & util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
    End Function

    Function getidProducto_x_Item_Remito_Venta(ByVal id_item_remito_venta As Long) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "p.id_producto "
        query += "FROM Productos_x_Items_Remitos_Ventas AS pirv, "
        query += "Productos AS p "
        query += "WHERE pirv.fk_id_producto = p.id_producto "
        query += "AND pirv.fk_id_item_remito_venta = " & id_item_remito_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))
    End Function

    ''' <summary>
    ''' Adds up can_item_remito_venta over every delivery-note item that links this product to this
    ''' order, giving the quantity already delivered. If nothing matches, SUM gives NULL and
    ''' obtenerNumeroNoNulo turns it into a number.
    ''' </summary>
    Function getCantidadRemitada_x_Producto_x_Pedido(ByVal IDProducto As Long, ByVal IDPedido As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        ' The alias is in double quotes so PostgreSQL keeps its capital C. getCampo("Cantidad")
        ' then finds the column.
        query += "SUM(irv.can_item_remito_venta) AS ""Cantidad"" "
        query += "FROM Productos_x_Items_Remitos_Ventas AS pirv, "
        query += "Items_Remitos_Ventas AS irv "
        query += "WHERE pirv.fk_id_item_remito_venta = irv.id_item_remito_venta "
        query += "AND pirv.fk_id_producto = " & IDProducto & " "
        query += "AND pirv.fk_id_pedido = " & IDPedido & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
    End Function

    Function getid_producto_x_item_remito_venta() As Long
        getid_producto_x_item_remito_venta = CLng(v_id_producto_x_item_remito_venta)
    End Function

    Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function

    Function getfk_id_producto() As Long
        getfk_id_producto = CLng(v_fk_id_producto)
    End Function

    Function getfk_id_item_remito_venta() As Long
        getfk_id_item_remito_venta = CLng(v_fk_id_item_remito_venta)
    End Function

    Function getfk_id_pedido() As Long
        getfk_id_pedido = CLng(v_fk_id_pedido)
    End Function

    ''' <summary>
    ''' Deletes every link row for the given delivery-note item id. It does not use the link's own
    ''' primary key.
    ''' </summary>
    Function eliminarProducto_x_Item_Remito_Venta(ByVal idItem_remito_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Productos_x_Items_Remitos_Ventas "
        query += "WHERE (fk_id_item_remito_venta = " & idItem_remito_venta & ") "
        eliminarProducto_x_Item_Remito_Venta = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True if the delivery-note item has a product link, and in that case also loads the
    ''' link into the fields. v_fk_id_pedido is not read here, so it keeps its earlier value.
    ''' </summary>
    Function existeProducto_x_Item_Remito_Venta(ByVal idItemRV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pirv.id_producto_x_item_remito_venta, "
        query += "pirv.fk_id_producto, "
        query += "pirv.fk_id_item_remito_venta, "
        query += "p.des_producto "
        query += "FROM Productos_x_Items_Remitos_Ventas AS pirv, "
        query += "Productos AS p "
        query += "WHERE pirv.fk_id_producto = p.id_producto "
        query += "AND pirv.fk_id_item_remito_venta = " & idItemRV & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeProducto_x_Item_Remito_Venta = False
        Else
            v_id_producto_x_item_remito_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_remito_venta"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_remito_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_remito_venta"))
            v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
            existeProducto_x_Item_Remito_Venta = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True if any delivery-note item links to this product, whatever the item or order.
    ''' </summary>
    Function existeProducto_en_Item_Remito_Venta(ByVal idProducto As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM Productos_x_Items_Remitos_Ventas "
        query += "WHERE (fk_id_producto = " & idProducto & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeProducto_en_Item_Remito_Venta = False
        Else
            existeProducto_en_Item_Remito_Venta = True
        End If
        conPostgreSQL.closeConection()
    End Function

End Class
