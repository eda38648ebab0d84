' Manages the rows in Productos_x_Items_Clientes_Comprobantes_Ventas that link a product to a
' client's sale item, joined to Productos for the code and description. The two ids come in
' through setters and are written by guardarProducto_x_Item_Cliente_Comprobante_Venta. The lookup
' methods load the fields from the current row of their result, and the getters return them,
' converting ids with CLng on every call. Each query method opens a new conPostgreSQL, runs one
' statement and closes it. Deletion works either by item id or by client id; the client version
' reaches the items through a subquery on items_clientes_comprobantes_ventas.
Imports ClasesConexionGestionIntegral
Public Class clsProducto_x_Item_Cliente_Comprobante_Venta

    Private util As New clsUtilidades

    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' The id fields hold text. The setters store them already normalized by CLng, while the
    ''' loaders store the database text as it arrives.
    ''' </summary>
    Private v_id_producto_x_item_cliente_comprobante_venta As String
    Private v_fk_id_item_cliente_comprobante_venta As String
    Private v_fk_id_producto As String
    Private v_des_producto As String
    ''' <summary>
    ''' Only nuevoProducto_x_Item_Cliente_Comprobante_Venta and
    ''' existeProducto_x_Item_Cliente_en_Comprobantes_Ventas set this field. After the other
    ''' lookups, getcod_producto therefore still returns whatever it held before.
    ''' </summary>
    Private v_cod_producto As String

    Public Sub nuevoProducto_x_Item_Cliente_Comprobante_Venta()
        v_id_producto_x_item_cliente_comprobante_venta = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_cliente_comprobante_venta = ""
        v_cod_producto = ""
    End Sub

    ''' <summary>
    ''' Funcion que permite registrar un nuevo Producto_x_Item_Cliente_Comprobante_Venta
    ''' </summary>
    ''' <returns>Devuelve TRUE en caso de realizar el registro del Producto_x_Item_Cliente_Comprobante_Venta o FALSE si NO se realizo el registro</returns>
    Public Function guardarProducto_x_Item_Cliente_Comprobante_Venta() As Boolean
        ' The INSERT text is built before openConection, so a CLng failure on an unset id throws
        ' before any connection is opened.
        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO Productos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "(fk_id_producto, "
        query &= "fk_id_item_cliente_comprobante_venta) "
        ' Only the two foreign keys go into the INSERT. The object's own link id is neither
        ' written nor updated by the save.
        query &= "VALUES (" & CLng(v_fk_id_producto) & ", "
        query &= "" & CLng(v_fk_id_item_cliente_comprobante_venta) & ") "
        conPostgreSQL.openConection("")
        Dim blnResultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return blnResultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        ' CLng parses the text and the result is stored back as a string. For example, " 42 " is
        ' kept as "42", and non-numeric text throws here instead of at save time.
        Me.v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    Public Sub setfk_id_item_cliente_comprobante_venta(ByVal fk_id_item_cliente_comprobante_venta As String)
        Me.v_fk_id_item_cliente_comprobante_venta = CLng(fk_id_item_cliente_comprobante_venta)
    End Sub

    ''' <summary>
    ''' Funcion que permite obtener todos los datos de un Producto_x_Item_Cliente_Comprobante_Venta dado su identificador
    ''' del Producto_x_Item_Cliente_Comprobante_Venta
    ''' </summary>
    ''' <param name="id_producto_x_item_cliente_comprobante_venta">Identificador del Producto_x_Item_Cliente_Comprobante_Venta</param>
    Public Sub getProducto_x_Item_Cliente_Comprobante_Venta(ByVal id_producto_x_item_cliente_comprobante_venta As Int64)
        ' The inner join on Productos supplies the description, so a link whose product has no
        ' Productos row is not found. v_cod_producto is left as it was, and the fields are copied
        ' after closeConection.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT picv.id_producto_x_item_cliente_comprobante_venta, "
        query &= "picv.fk_id_producto, "
        query &= "picv.fk_id_item_cliente_comprobante_venta, "
        query &= "p.des_producto "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas AS picv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND picv.id_producto_x_item_cliente_comprobante_venta = " & id_producto_x_item_cliente_comprobante_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_producto_x_item_cliente_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_cliente_comprobante_venta"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_cliente_comprobante_venta"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
    End Sub

    ''' <summary>
    ''' Looks up the product linked to the given item and returns its code and description joined by
    ''' " - ". For example, code "A1" and description "Tornillo" give "A1 - Tornillo". As a side
    ''' effect it overwrites v_fk_id_producto with that product's id, so getfk_id_producto
    ''' afterwards reports this item's product.
    ''' </summary>
    Public Function getcod_producto_y_des_producto_x_Item_Comprobante_Venta(ByVal id_item_comprobante_venta As Int64) As String
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "p.id_producto, "
        query &= "p.cod_producto, "
        query &= "p.des_producto "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas AS picv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND picv.fk_id_item_cliente_comprobante_venta = " & id_item_comprobante_venta & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))
        getcod_producto_y_des_producto_x_Item_Comprobante_Venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto")) & " - " & _
                util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
    End Function

    Public Function getid_producto_x_item_cliente_comprobante_venta() As Int64
        getid_producto_x_item_cliente_comprobante_venta = CLng(v_id_producto_x_item_cliente_comprobante_venta)
    End Function
    Public Function getdes_producto() As String
        getdes_producto = v_des_producto
    End Function
    Public Function getcod_producto() As String
        getcod_producto = v_cod_producto
    End Function
    Public Function getfk_id_producto() As Int64
        getfk_id_producto = CLng(v_fk_id_producto)
    End Function
    Public Function getfk_id_item_cliente_comprobante_venta() As Int64
        getfk_id_item_cliente_comprobante_venta = CLng(v_fk_id_item_cliente_comprobante_venta)
    End Function

    ''' <summary>
    ''' Funcion que permite eliminar un Producto_x_Item_Cliente_Comprobante_Venta dado su Item_Cliente_Comprobante_Venta
    ''' </summary>
    ''' <param name="idItem_Cliente_comprobante_venta">Identificador del Item_Cliente_Comprobante_Venta</param>
    ''' <returns>Devuelve TRUE en caso de realizar la eliminacion del Producto_x_Item_Cliente_Comprobante_Venta o FALSE en caso de no realizar la eliminacion</returns>
    Public Function eliminarProducto_x_Item_Cliente_Comprobante_Venta(ByVal idItem_Cliente_comprobante_venta As Int64) As Boolean
        ' Removes every link row of one item, whatever product each row points at.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE (fk_id_item_cliente_comprobante_venta = " & idItem_Cliente_comprobante_venta & ") "
        Dim blnResultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return blnResultado
    End Function

    ''' <summary>
    ''' Funcion que permite eliminar un Producto_x_Item_Cliente_Comprobante_Venta dado su CLIENTE
    ''' </summary>
    ''' <param name="idCliente">Identificador del Cliente</param>
    ''' <returns>Devuelve TRUE en caso de realizar la eliminacion del Producto_x_Item_Cliente_Comprobante_Venta o FALSE en caso de no realizar la eliminacion</returns>
    Public Function eliminarProducto_x_Item_Cliente_Comprobante_Venta_x_IDCliente(ByVal idCliente As Int64) As Boolean
        ' The subquery turns the client id into the ids of that client's items, so every link row
        ' of any of those items is removed. This only works while the items still exist in
        ' items_clientes_comprobantes_ventas.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE fk_id_item_cliente_comprobante_venta IN (SELECT id_item_cliente_comprobante_venta "
        query &= "FROM items_clientes_comprobantes_ventas "
        query &= "WHERE (fk_id_cliente = " & idCliente & ")) "
        Dim blnResultado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return blnResultado
    End Function

    ''' <summary>
    ''' Returns True when at least one link row of any item, for any client, refers to the product.
    ''' estaVacio is read before closeConection.
    ''' </summary>
    Public Function existeProducto_en_Item_Comprobante_Venta(ByVal idProducto As Int64) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas "
        query &= "WHERE (fk_id_producto = " & idProducto & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeProducto_en_Item_Comprobante_Venta = False
        Else
            existeProducto_en_Item_Comprobante_Venta = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Uses the same join as getProducto_x_Item_Cliente_Comprobante_Venta but is keyed on the item
    ''' id and also reads cod_producto. The fields are loaded only when a row exists, so on False
    ''' they keep their previous values.
    ''' </summary>
    Public Function existeProducto_x_Item_Cliente_en_Comprobantes_Ventas(ByVal idItemCCV As Int64) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT picv.id_producto_x_item_cliente_comprobante_venta, "
        query &= "picv.fk_id_producto, "
        query &= "picv.fk_id_item_cliente_comprobante_venta, "
        query &= "p.cod_producto, "
        query &= "p.des_producto "
        query &= "FROM Productos_x_Items_Clientes_Comprobantes_Ventas AS picv, "
        query &= "Productos AS p "
        query &= "WHERE picv.fk_id_producto = p.id_producto "
        query &= "AND picv.fk_id_item_cliente_comprobante_venta = " & idItemCCV & " "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            existeProducto_x_Item_Cliente_en_Comprobantes_Ventas = False
        Else
            v_id_producto_x_item_cliente_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_cliente_comprobante_venta"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_cliente_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_cliente_comprobante_venta"))
            v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
            v_cod_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))
            existeProducto_x_Item_Cliente_en_Comprobantes_Ventas = True
        End If
        conPostgreSQL.closeConection()
    End Function

End Class
