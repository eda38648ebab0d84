' Records and looks up the links between products and order items in the Productos_x_Items_Pedidos
' table, joined to Productos for codes and descriptions. To add a link, a caller clears the fields
' with nuevoProducto_x_Item_Pedido, sets both keys, then calls guardarProducto_x_Item_Pedido. The
' lookup methods instead fill the same private fields, which the get functions then return. Each
' database method assigns a fresh connection to the shared mdlClasesSistema.conPostgreSQL, opens
' it, runs one statement and closes it. The loaders then read their columns from that shared
' object, so another class replacing it in between would change what they read.
Imports ClasesConexionGestionIntegral
Public Class clsProducto_x_Item_Pedido

#Region "Declaraciones"
    Dim util As clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    'Item_Pedido
    Dim v_id_producto_x_item_pedido As String
    Dim v_fk_id_item_pedido As String
    Dim v_fk_id_producto As String
    Dim v_des_producto As String
    Dim v_cod_producto As String
    'Pedido
    Dim v_id_pedido As String
    Dim v_fec_pedido As String
    Dim v_cantidad As String
    Dim v_UnitarioTotal As String
    Dim v_UnitarioNeto As String
    Dim v_comprobante As String
#End Region

#Region "Constructor"
    Public Sub New()
        util = New clsUtilidades
    End Sub
#End Region

#Region "Metodos para Llenar el Combo de Productos_x_Items_Pedidos"

    ''' <summary>
    ''' Clears only the link fields and leaves the order fields as they are. After this, the Long
    ''' getters and guardarProducto_x_Item_Pedido need both keys set again before they can convert
    ''' them.
    ''' </summary>
    Public Sub nuevoProducto_x_Item_Pedido()
        v_id_producto_x_item_pedido = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_pedido = ""
        v_cod_producto = ""
    End Sub

    ''' <summary>
    ''' Both keys go through CLng while the statement is built, so a key that is still empty or not
    ''' numeric throws before any connection is opened. The return value is whatever insercion
    ''' reports.
    ''' </summary>
    Public Function guardarProducto_x_Item_Pedido() As Boolean
        query = "INSERT INTO Productos_x_Items_Pedidos "
        query += "(fk_id_producto, "
        query += "fk_id_item_pedido) "
        query += "VALUES (" & CLng(v_fk_id_producto) & ", "
        query += CLng(v_fk_id_item_pedido) & ") "

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        Dim resultado As Boolean = mdlClasesSistema.conPostgreSQL.insercion(query)

        mdlClasesSistema.conPostgreSQL.closeConection()
        Return resultado

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CLng normalises the text before it is stored back as a string, so "007" is kept as "7" and
    ''' "12.6" as "13". Text that is not numeric throws here rather than at insert time.
    ''' </summary>
    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    Public Sub setfk_id_item_pedido(ByVal fk_id_item_pedido As String)
        v_fk_id_item_pedido = CLng(fk_id_item_pedido)
    End Sub

    ''' <summary>
    ''' Loads one link row by its own id together with the product description. The fields are read
    ''' from the shared connection after closeConection, so they come from the result that consultas
    ''' kept there, and only one row's values are taken.
    ''' </summary>
    Public Sub getProducto_x_Item_Pedido(ByVal id_producto_x_item_pedido As Long)
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pip.id_producto_x_item_pedido, "
        query += "pip.fk_id_producto, "
        query += "pip.fk_id_item_pedido, "
        query += "p.des_producto "
        query += "FROM Productos_x_Items_Pedidos AS pip, "
        query += "Productos AS p "
        query += "WHERE pip.fk_id_producto = p.id_producto "
        query += "AND pip.id_producto_x_item_pedido = " & id_producto_x_item_pedido & " "

        mdlClasesSistema.conPostgreSQL.consultas(query)

        mdlClasesSistema.conPostgreSQL.closeConection()


        v_id_producto_x_item_pedido = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_Producto_x_item_pedido"))
        v_fk_id_producto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_pedido = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_item_pedido"))
        v_des_producto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_producto"))
    End Sub

    ''' <summary>
    ''' Builds the display text "code - description" for the product of an order item. As a side
    ''' effect it stores that product's id in v_fk_id_producto, which getfk_id_producto then
    ''' returns.
    ''' </summary>
    Public Function getcod_producto_y_des_producto_x_Item_Pedido(ByVal id_item_pedido As Long, ByVal mostrarPresentacion As Boolean) As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query += "p.id_producto, "
        query += "p.cod_producto, "
        query += "p.des_producto "
        ' The concatenation keeps the alias des_producto, so the same getCampo call reads it
        ' either way. A NULL pre_producto is read as an empty string.
        If mostrarPresentacion Then
            query += " || "
            query += "' '"
            query += " || "
            query += "COALESCE(p.pre_producto, '') AS des_producto "
        End If
        query += "FROM Productos_x_Items_Pedidos AS pip, "
        query += "Productos AS p "
        query += "WHERE pip.fk_id_producto = p.id_producto "
        ' Filters by order item, not by link id, so if the item has several products only the row
        ' that getCampo reads is used.
        query += "AND pip.fk_id_item_pedido = " & id_item_pedido & " "

        mdlClasesSistema.conPostgreSQL.consultas(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        v_fk_id_producto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_producto"))
        ' With cod_producto A1, des_producto Tornillo, pre_producto 10mm and mostrarPresentacion
        ' set, this returns "A1 - Tornillo 10mm". With mostrarPresentacion off it returns "A1 -
        ' Tornillo".
        Return util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cod_producto")) & " - " & util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_producto"))
    End Function

    Public Function getid_producto_x_item_pedido() As Long
        Return v_id_producto_x_item_pedido
    End Function

    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    Public Function getcod_producto() As String
        Return v_cod_producto
    End Function

    Public Function getfk_id_producto() As Long
        Return v_fk_id_producto
    End Function

    Public Function getfk_id_item_pedido() As Long
        Return v_fk_id_item_pedido
    End Function

    Public Function getUnitarioTotal() As String
        Return v_UnitarioTotal
    End Function

    Public Function getUnitarioNeto() As String
        Return v_UnitarioNeto
    End Function

    Public Function getfec_pedido() As String
        Return v_fec_pedido
    End Function

    Public Function getcantidad() As String
        Return v_cantidad
    End Function

    Public Function getcomprobante() As String
        Return v_comprobante
    End Function

    Public Function getid_pedido() As String
        Return v_id_pedido
    End Function

    ''' <summary>
    ''' Deletes every link of the given order item, keyed on fk_id_item_pedido rather than on a link
    ''' id, and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarProducto_x_Item_Pedido(ByVal idItem_pedido As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Productos_x_Items_Pedidos "
        query += "WHERE (fk_id_item_pedido = " & idItem_pedido & ") "

        Dim resultado As Boolean = mdlClasesSistema.conPostgreSQL.eliminacion(query)

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return resultado
    End Function

    ''' <summary>
    ''' Returns True when any order item references the product. The emptiness check is made before
    ''' closing, while the result is still on the connection.
    ''' </summary>
    Public Function existeProducto_en_Item_Pedido(ByVal idProducto As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT * "
        query += "FROM Productos_x_Items_Pedidos "
        query += "WHERE (fk_id_producto = " & idProducto & ") "

        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim devolver As Boolean
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            devolver = False
        Else
            devolver = True
        End If

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return devolver
    End Function

    ''' <summary>
    ''' Like getcod_producto_y_des_producto_x_Item_Pedido, this filters by order item. It loads
    ''' every link field including cod_producto and returns True when the item has a product. When
    ''' there is none, it leaves the fields untouched.
    ''' </summary>
    Public Function existeProducto_x_Item_en_Pedidos(ByVal idItemPedido As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT pip.id_producto_x_item_pedido, "
        query += "pip.fk_id_producto, "
        query += "pip.fk_id_item_pedido, "
        query += "p.cod_producto, "
        query += "p.des_producto "
        query += "FROM Productos_x_Items_Pedidos AS pip, "
        query += "Productos AS p "
        query += "WHERE pip.fk_id_producto = p.id_producto "
        query += "AND pip.fk_id_item_pedido = " & idItemPedido & " "

        mdlClasesSistema.conPostgreSQL.consultas(query)

        Dim devolver As Boolean
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            devolver = False
        Else
            'Cargo las propiedades con los valores
            v_id_producto_x_item_pedido = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_Producto_x_item_pedido"))
            v_fk_id_producto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_pedido = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_item_pedido"))
            v_des_producto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_producto"))
            v_cod_producto = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cod_producto"))
            devolver = True
        End If

        mdlClasesSistema.conPostgreSQL.closeConection()

        Return devolver
    End Function

#End Region

End Class
