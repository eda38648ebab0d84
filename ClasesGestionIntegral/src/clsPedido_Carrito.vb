' Holds one shopping-cart order line as text fields and moves it to and from the Pedidos_Carrito
' table through conPostgreSQL. Each database method replaces conPostgreSQL with a new
' clsConectarPostgreSQL, opens it, runs one statement and closes it. The setters fill the fields
' that guardarPedidoCarriro turns into an INSERT, and getPedidoCarrito reads a row back into them.
' esProducto_en_PedidoCarrito stores the matched row id, which getid_pedido_carrito returns for
' sumarCantidad, actualizarCantidad or eliminarPedidoCarrito. Numbers stay as text until SQL is
' built or a getter converts them.
Imports ClasesConexionGestionIntegral
Imports System.Globalization

Public Class clsPedido_Carrito
    '-------------------------------------------
    '   PRIVATE ATRIBUTES
    '-------------------------------------------
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Filled only by getPedidoCarrito and esProducto_en_PedidoCarrito and cleared by nuevoPedido;
    ''' guardarPedidoCarriro never sets it, so after an insert it keeps its earlier value.
    ''' </summary>
    Private v_id_pedido_carrito As String
    ''' <summary>
    ''' Holds the text setfec_pedido formatted as yyyy-MM-dd HH:mm:ss, or the column value as
    ''' getPedidoCarrito read it.
    ''' </summary>
    Private v_fec_pedido As String
    Private v_imp_int_pedido As String
    Private v_fk_id_producto As String
    Private v_fk_id_cliente As String
    Private v_can_pedido As String
    Private v_porc_desc_pedido As String
    Private v_imp_neto_pedido As String
    Private v_porc_iva_pedido As String
    '------------------------------------------
    '   PUBLIC FUNCTIONS
    '------------------------------------------
    Public Sub nuevoPedido()
        v_porc_desc_pedido = ""
        v_id_pedido_carrito = ""
        v_fec_pedido = ""
        v_imp_int_pedido = ""
        v_imp_neto_pedido = ""
        v_fk_id_cliente = ""
        v_can_pedido = ""
        v_fk_id_producto = ""
        v_porc_iva_pedido = ""
    End Sub
    ''' <summary>
    ''' Every field except the id must hold convertible text before the call. CDbl and CLng run
    ''' while the query is built, before openConection, so a bad value throws before anything is
    ''' opened. In a culture with a comma decimal, "12,5" parses to 12.5 and is written as 12.5, so
    ''' the numbers in the SQL do not depend on culture.
    ''' </summary>
    Public Function guardarPedidoCarriro() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO Pedidos_Carrito "
        query += "(fec_pedido, "
        query += "imp_int_pedido, "
        query += "porc_desc_pedido, "
        query += "porc_iva_pedido, "
        query += "imp_neto_pedido, "
        query += "fk_id_producto, "
        query += "fk_id_cliente, "
        query += "can_pedido) "
        ' Only the date is quoted. setfec_pedido has already put it in a fixed pattern.
        query += "VALUES ('" + v_fec_pedido + "', "
        query += CDbl(v_imp_int_pedido).ToString(CultureInfo.InvariantCulture) + ", "
        query += CDbl(v_porc_desc_pedido).ToString(CultureInfo.InvariantCulture) + ", "
        query += CDbl(v_porc_iva_pedido).ToString(CultureInfo.InvariantCulture) + ", "
        query += CDbl(v_imp_neto_pedido).ToString(CultureInfo.InvariantCulture) + ", "
        ' CLng rounds fractional text to the nearest whole number, with ties going to the even one
        ' (7.5 becomes 8), so the SQL always gets a plain integer.
        query += CStr(CLng(v_fk_id_producto)) + ", "
        query += CStr(CLng(v_fk_id_cliente)) + ", "
        query += CDbl(v_can_pedido).ToString(CultureInfo.InvariantCulture) + ") "
        conPostgreSQL.openConection("")
        guardarPedidoCarriro = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setimp_neto_pedido(ByVal imp_neto_pedido As String)
        v_imp_neto_pedido = imp_neto_pedido
    End Sub
    Public Sub setporc_iva_pedido(ByVal porc_iva_pedido As String)
        v_porc_iva_pedido = porc_iva_pedido
    End Sub
    Public Sub setporc_desc_pedido(ByVal porc_desc_pedido As String)
        v_porc_desc_pedido = porc_desc_pedido
    End Sub

    Public Sub setimp_int_pedido(ByVal imp_int_pedido As String)
        v_imp_int_pedido = imp_int_pedido
    End Sub

    Public Sub setfec_pedido(ByVal fec_pedido As String)
        ' CDate parses with the current culture and throws on text it cannot read. The fixed
        ' pattern then gives a culture-independent timestamp for the INSERT.
        v_fec_pedido = Format(CDate(fec_pedido), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        v_fk_id_producto = fk_id_producto
    End Sub

    Public Sub setcan_pedido(ByVal can_pedido As String)
        v_can_pedido = can_pedido
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
    ''' <summary>
    ''' Overwrites the quantity. If can_pedido is 3, actualizarCantidad(id, 2) leaves 2, while
    ''' sumarCantidad(id, 2) leaves 5.
    ''' </summary>
    Public Function actualizarCantidad(ByVal idPedidoCarrito As Long, ByVal cant As Double) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Pedidos_Carrito "
        query += "SET can_pedido = " + cant.ToString(CultureInfo.InvariantCulture) + " "
        query += "WHERE (id_pedido_carrito = " + CStr(idPedidoCarrito) + ")"
        actualizarCantidad = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' The addition happens inside the UPDATE (can_pedido + cant), so no earlier read is needed,
    ''' and a negative cant lowers the quantity. If the id does not exist, no row matches.
    ''' </summary>
    Public Function sumarCantidad(ByVal idPedidoCarrito As Long, ByVal cant As Double) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Pedidos_Carrito "
        query += "SET can_pedido = can_pedido + " + cant.ToString(CultureInfo.InvariantCulture) + " "
        query += "WHERE (id_pedido_carrito = " + CStr(idPedidoCarrito) + ")"
        sumarCantidad = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Loads one row into the fields. getCampo is read after closeConection, so the values come
    ''' from the result that consultas left in conPostgreSQL. The id, discount and gross amount pass
    ''' through obtenerNumeroNoNulo, and the other columns pass through obtenerValorNoNulo before
    ''' CStr.
    ''' </summary>
    Public Sub getPedidoCarrito(ByVal idPedidoCarrito As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "pc.id_pedido_carrito, "
        query += "pc.fec_pedido, "
        query += "pc.imp_int_pedido, "
        query += "pc.porc_desc_pedido, "
        query += "pc.fk_id_cliente, "
        query += "pc.porc_iva_pedido, "
        query += "pc.fk_id_producto, "
        query += "pc.can_pedido, "
        query += "pc.imp_neto_pedido "
        query += "FROM Pedidos_Carrito AS pc "
        query += "WHERE pc.id_pedido_carrito = " + CStr(idPedidoCarrito) + " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_pedido_carrito = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pedido_carrito")))
        v_fec_pedido = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_pedido")))
        v_porc_desc_pedido = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_pedido")))
        v_imp_int_pedido = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_int_pedido")))
        v_fk_id_producto = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto")))
        v_fk_id_cliente = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente")))
        v_can_pedido = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_pedido")))
        v_imp_neto_pedido = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_pedido")))
        v_porc_iva_pedido = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_pedido")))

    End Sub

    ''' <summary>
    ''' Checks whether this client already has this product in the cart. On a match it keeps the
    ''' first returned row's id, so a caller can add to that line with sumarCantidad instead of
    ''' inserting a second one. The other fields are left as they were.
    ''' </summary>
    Public Function esProducto_en_PedidoCarrito(ByVal IDProducto As Long, ByVal IDCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM pedidos_carrito "
        query += "WHERE (fk_id_producto = " + CStr(IDProducto) + ") "
        query += "AND (fk_id_cliente = " + CStr(IDCliente) + ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            esProducto_en_PedidoCarrito = False
        Else
            v_id_pedido_carrito = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pedido_carrito")))
            esProducto_en_PedidoCarrito = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Throws InvalidCastException while the id is empty, for example after nuevoPedido or before
    ''' any lookup has found a row.
    ''' </summary>
    Public Function getid_pedido_carrito() As Long
        getid_pedido_carrito = CLng(v_id_pedido_carrito)
    End Function
    Public Function getfec_pedido() As String
        getfec_pedido = v_fec_pedido
    End Function

    Public Function getimp_int_pedido() As String
        getimp_int_pedido = v_imp_int_pedido
    End Function

    Public Function getfk_id_producto() As Long
        getfk_id_producto = CLng(v_fk_id_producto)
    End Function

    Public Function getfk_id_cliente() As Long
        getfk_id_cliente = CLng(v_fk_id_cliente)
    End Function

    ''' <summary>
    ''' The quantity is written through CDbl, but here it is rounded to a whole number: 2.5 comes
    ''' back as 2 and 3.5 as 4, because ties go to the even number.
    ''' </summary>
    Public Function getcan_pedido() As Long
        getcan_pedido = CLng(v_can_pedido)
    End Function
    Public Function getporc_desc_pedido() As String
        getporc_desc_pedido = v_porc_desc_pedido
    End Function
    Public Function getporc_iva_pedido() As String
        getporc_iva_pedido = v_porc_iva_pedido
    End Function
    ''' <summary>
    ''' Removes one line by its id. eliminarPedidosCarrito_x_IDCliente below removes a client's
    ''' whole cart with a single DELETE.
    ''' </summary>
    Public Function eliminarPedidoCarrito(ByVal id_pedido_carrito As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Pedidos_Carrito "
        query += "WHERE (id_pedido_carrito = " + CStr(id_pedido_carrito) + ") "
        eliminarPedidoCarrito = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function eliminarPedidosCarrito_x_IDCliente(ByVal IDCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM Pedidos_Carrito "
        query += "WHERE (fk_id_cliente = " + CStr(IDCliente) + ") "
        eliminarPedidosCarrito_x_IDCliente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function


End Class
