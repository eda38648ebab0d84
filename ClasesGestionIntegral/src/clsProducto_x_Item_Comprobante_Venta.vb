''' <summary>
''' Reads and writes rows of Productos_x_Items_Comprobantes_Ventas, which link a product, an
''' optional order and a sale invoice line, and answers lookups that join them with Productos,
''' Items_Comprobantes_Ventas and the invoices. Each database method puts a new connection object
''' into mdlClasesSistema.conPostgreSQL, opens it, runs one SQL string built in the shared query
''' field, and closes it. Lookups also copy result columns into the v_ fields, so the get methods
''' return whatever the last lookup on this instance loaded. To insert a row, call
''' nuevoProducto_x_Item_Comprobante_Venta, then the set methods, then
''' guardarProducto_x_Item_Comprobante_Venta.
''' </summary>
Public Class clsProducto_x_Item_Comprobante_Venta
    Dim util As clsUtilidades = New clsUtilidades
    Dim MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' Keys are kept as strings. The set methods store them as whole-number text, and the Long get
    ''' methods convert them back.
    ''' </summary>
    Dim v_id_producto_x_item_comprobante_venta As String
    Dim v_fk_id_item_comprobante_venta As String
    Dim v_fk_id_producto As String

    Dim v_des_producto As String
    Dim v_cod_producto As String
    ''' <summary>
    ''' These are filled only by existeUltima_Venta_x_Cliente_x_Producto and are returned as stored
    ''' text by their get methods.
    ''' </summary>
    Dim v_id_comprobante_venta, v_fec_comprobante_venta, v_cantidad, v_UnitarioTotal, v_UnitarioNeto, v_comprobante As String
    ''' <summary>
    ''' "0" means no order, and guardarProducto_x_Item_Comprobante_Venta writes that as NULL.
    ''' </summary>
    Dim v_fk_id_pedido As String

    ''' <summary>
    ''' The order key starts at "0", so an insert without setfk_id_pedido stores NULL. The product
    ''' and item keys become empty and must be set before saving, because CLng cannot convert an
    ''' empty string.
    ''' </summary>
    Public Sub nuevoProducto_x_Item_Comprobante_Venta()
        v_fk_id_pedido = "0"
        v_id_producto_x_item_comprobante_venta = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_comprobante_venta = ""
        v_cod_producto = ""
    End Sub

    Public Function guardarProducto_x_Item_Comprobante_Venta() As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL

        query = "INSERT INTO Productos_x_Items_Comprobantes_Ventas "
        query = query + "(fk_id_producto, "
        query = query + "fk_id_pedido, "
        query = query + "fk_id_item_comprobante_venta) "
        ' CLng writes each key as a bare number into the SQL text, so a non-numeric key throws
        ' here before the connection is opened.
        query = query + "VALUES (" & CLng(v_fk_id_producto) & ", "
        ' Order 0 becomes SQL Null, so a link left at the "0" set by nuevo gets fk_id_pedido NULL,
        ' while an order set to 57 is written as 57.
        If CLng(v_fk_id_pedido) = 0 Then
            query = query + "Null, "
        Else
            query = query & CLng(v_fk_id_pedido) & ", "
        End If
        query = query & CLng(v_fk_id_item_comprobante_venta) & ") "

        mdlClasesSistema.conPostgreSQL.openConection("")
        ' The result of insercion is returned after the connection is closed.
        Dim resultado As Boolean = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_producto(ByVal fk_id_producto As String)
        ' CLng checks and normalises the text, and the Long is stored back as a string: "0042" is
        ' kept as "42", and a non-numeric value throws without changing the field.
        v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    Public Sub setfk_id_item_comprobante_venta(ByVal fk_id_item_comprobante_venta As String)
        v_fk_id_item_comprobante_venta = CLng(fk_id_item_comprobante_venta)
    End Sub

    Public Sub setfk_id_pedido(ByVal fk_id_pedido As String)
        v_fk_id_pedido = CLng(fk_id_pedido)
    End Sub

    ''' <summary>
    ''' Loads one link row by its own id, joined to Productos for the product description, into the
    ''' v_ fields.
    ''' </summary>
    Public Sub getProducto_x_Item_Comprobante_Venta(ByVal id_producto_x_item_comprobante_venta As Long)

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT picv.id_producto_x_item_comprobante_venta, "
        query = query + "picv.fk_id_producto, "
        query = query + "picv.fk_id_pedido, "
        query = query + "picv.fk_id_item_comprobante_venta, "
        query = query + "p.des_producto "
        query = query + "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query = query + "Productos AS p "
        query = query + "WHERE picv.fk_id_producto = p.id_producto "
        query = query + "AND picv.id_producto_x_item_comprobante_venta = " & id_producto_x_item_comprobante_venta & " "

        conPostgreSQL.consultas(query)

        ' The fields are read only after closeConection, so this relies on consultas keeping the
        ' result in the connection object.
        conPostgreSQL.closeConection()

        v_id_producto_x_item_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_comprobante_venta"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_comprobante_venta"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
        ' fk_id_pedido may be NULL here, since the insert writes NULL for order 0.
        v_fk_id_pedido = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_pedido"))

    End Sub

    ''' <summary>
    ''' Builds a "code - description" label for the product linked to an invoice line, and as a side
    ''' effect stores that product's id in v_fk_id_producto. Example: code A12, description Bolt and
    ''' presentation x100 give "A12 - Bolt x100" when mostrarPresentacion is True, and "A12 - Bolt"
    ''' when it is False.
    ''' </summary>
    Public Function getcod_producto_y_des_producto_x_Item_Comprobante_Venta(ByVal id_item_comprobante_venta As Long, ByVal mostrarPresentacion As Boolean) As String

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "p.id_producto, "
        query = query + "p.cod_producto, "
        query = query + "p.des_producto "
        ' A NULL pre_producto is read as an empty string. The alias keeps the column name
        ' des_producto in both branches.
        If mostrarPresentacion Then
            query = query + " || "
            query = query + "' '"
            query = query + " || "
            query = query + "COALESCE(p.pre_producto, '') AS des_producto "
        End If
        query = query + "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query = query + "Productos AS p "
        query = query + "WHERE picv.fk_id_producto = p.id_producto "
        query = query + "AND picv.fk_id_item_comprobante_venta = " & id_item_comprobante_venta & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' If the line links several products, only the row that getCampo returns is used.
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_producto"))
        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto")) & " - " & util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))

    End Function

    ''' <summary>
    ''' The key is held as text, so the Long return converts it. After
    ''' nuevoProducto_x_Item_Comprobante_Venta the field is an empty string, which cannot be
    ''' converted.
    ''' </summary>
    Public Function getid_producto_x_item_comprobante_venta() As Long
        Return v_id_producto_x_item_comprobante_venta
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

    Public Function getfk_id_item_comprobante_venta() As Long
        Return v_fk_id_item_comprobante_venta
    End Function

    Public Function getfk_id_pedido() As Long
        Return v_fk_id_pedido
    End Function

    ''' <summary>
    ''' The unit Total and Neto, date, quantity, invoice label and invoice id stay Nothing until
    ''' existeUltima_Venta_x_Cliente_x_Producto finds a sale.
    ''' </summary>
    Public Function getUnitarioTotal() As String
        Return v_UnitarioTotal
    End Function

    Public Function getUnitarioNeto() As String
        Return v_UnitarioNeto
    End Function

    Public Function getfec_comprobante_venta() As String
        Return v_fec_comprobante_venta
    End Function

    Public Function getcantidad() As String
        Return v_cantidad
    End Function

    Public Function getcomprobante() As String
        Return v_comprobante
    End Function

    Public Function getid_comprobante_venta() As String
        Return v_id_comprobante_venta
    End Function

    ''' <summary>
    ''' Deletes every link row of the given invoice line, not one row by its own id, and returns the
    ''' result of eliminacion.
    ''' </summary>
    Public Function eliminarProducto_x_Item_Comprobante_Venta(ByVal idItem_comprobante_venta As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "DELETE "
        query = query + "FROM Productos_x_Items_Comprobantes_Ventas "
        query = query + "WHERE (fk_id_item_comprobante_venta = " & idItem_comprobante_venta & ") "
        Dim resultado As Boolean = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Tells whether the product appears on any invoice line. It fetches all matching rows only to
    ''' test estaVacio.
    ''' </summary>
    Public Function existeProducto_en_Item_Comprobante_Venta(ByVal idProducto As Long) As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query + "FROM Productos_x_Items_Comprobantes_Ventas "
        query = query + "WHERE (fk_id_producto = " & idProducto & ") "
        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio = True Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Works like getProducto_x_Item_Comprobante_Venta but is keyed by invoice line and also loads
    ''' cod_producto. fk_id_pedido is not selected, so v_fk_id_pedido keeps its previous value.
    ''' </summary>
    Public Function existeProducto_x_Item_en_Comprobantes_Ventas(ByVal idItemCV As Long) As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT picv.id_producto_x_item_comprobante_venta, "
        query = query + "picv.fk_id_producto, "
        query = query + "picv.fk_id_item_comprobante_venta, "
        query = query + "p.cod_producto, "
        query = query + "p.des_producto "
        query = query + "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query = query + "Productos AS p "
        query = query + "WHERE picv.fk_id_producto = p.id_producto "
        query = query + "AND picv.fk_id_item_comprobante_venta = " & idItemCV & " "
        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        ' When no row matches, the fields keep whatever an earlier call left in them.
        If conPostgreSQL.estaVacio() = True Then
            resultado = False
        Else

            v_id_producto_x_item_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_producto_x_item_comprobante_venta"))
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_comprobante_venta"))
            v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
            v_cod_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto"))

            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Sums the quantities of all invoice lines that link this product to this order. Example: two
    ''' matching lines with quantities 3 and 5 give 8. With no match, SUM yields NULL, which is
    ''' passed through obtenerNumeroNoNulo.
    ''' </summary>
    Public Function getCantidadFacturada_x_Producto_x_Pedido(ByVal IDProducto As Long, ByVal IDPedido As Long) As Double

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "SUM(icv.can_item_comprobante_venta) AS ""Cantidad"" "
        query = query + "FROM Productos_x_Items_Comprobantes_Ventas AS picv, "
        query = query + "Items_Comprobantes_Ventas AS icv "
        query = query + "WHERE picv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query = query + "AND picv.fk_id_producto = " & IDProducto & " "
        ' Links saved without an order have a NULL fk_id_pedido and never match this equality.
        query = query + "AND picv.fk_id_pedido = " & IDPedido & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))


    End Function

    ''' <summary>
    ''' Finds the product's newest sale to the client on an active invoice and loads its date, id,
    ''' label, quantity and unit Neto and Total into the fields. It returns False and leaves them
    ''' untouched when there is no such sale.
    ''' </summary>
    Public Function existeUltima_Venta_x_Cliente_x_Producto(ByVal idProducto As Long, ByVal idCliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "cv.fec_comprobante_venta AS ""Fecha"", "
        query = query + "cv.id_comprobante_venta AS ""ID"", "
        query = query + "tcv.des_tipo_comprobante_venta "
        query = query + "|| ' ' || "
        ' The label is the type, a space, the branch number left-padded with zeros to 4 digits, a
        ' dash, and the number padded to 8. Example: type FC, branch 3 and number 1234 give "FC
        ' 0003-00001234".
        query = query + "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query = query + "|| '-') || "
        query = query + "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query = query + "icv.can_item_comprobante_venta AS ""Cantidad"", "
        query = query + " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query = query + "+ "
        query = query + "(cv.porc_desc_comprobante_venta * "
        query = query + "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query + "/ 100)) "
        query = query + "As ""Neto"", "
        ' Total is the Neto plus the VAT on it. Example: Neto 115.5 with VAT 21
        ' gives 115.5 + 24.255 = 139.755. Lines of one invoice with equal quantity and Neto
        ' fall into one group, so Total averages them to show one unit, like Neto.
        query = query + "AVG(((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query + "+ "
        query = query + "(cv.porc_desc_comprobante_venta * "
        query = query + "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        ' The VAT term takes the line's VAT percentage of that same Neto and averages it over the
        ' group, like the first term.
        query = query + "AVG(icv.porc_iva_item_comprobante_venta * "
        query = query + "(((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query + "+ "
        query = query + "(cv.porc_desc_comprobante_venta * "
        query = query + "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + " AS ""Total"" "
        query = query + "FROM Comprobantes_Ventas AS cv, "
        query = query + "Tipos_Comprobantes_Ventas AS tcv, "
        query = query + "Items_Comprobantes_Ventas AS icv, "
        query = query + "Productos_x_Items_Comprobantes_Ventas AS pxicv, "
        query = query + "Productos AS p "
        query = query + "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query = query + "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query = query + "AND pxicv.fk_id_item_comprobante_venta = icv.id_item_comprobante_venta "
        query = query + "AND pxicv.fk_id_producto = p.id_producto "
        query = query + "AND p.id_producto =" & idProducto & " "
        query = query + "AND cv.fk_id_cliente = " & idCliente & " "
        query = query + "AND cv.estado_comprobante_venta = 'activo' "
        ' The groups repeat the invoice id, label, quantity and Neto expressions word for word, so
        ' any change to those select expressions must be copied here too.
        query = query + "GROUP BY "
        query = query + "cv.id_comprobante_venta, "
        query = query + "tcv.des_tipo_comprobante_venta "
        query = query + "|| ' ' || "
        query = query + "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query = query + "|| '-') || "
        query = query + "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query = query + "icv.can_item_comprobante_venta, "
        query = query + " ((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100) "
        query = query + "+ "
        query = query + "(cv.porc_desc_comprobante_venta * "
        query = query + "((icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.imp_neto_item_comprobante_venta)) / 100)) "
        query = query + "/ 100)) "
        ' The newest date comes first and one row is kept. Rows sharing the latest date come back
        ' in no set order.
        query = query + "ORDER BY cv.fec_comprobante_venta DESC "
        query = query + "LIMIT 1 "

        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio = True Then
            resultado = False
        Else

            v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("ID"))
            v_fec_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_comprobante = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Comprobante"))
            ' Quantity goes through obtenerNumeroNoNulo, while Total and Neto are kept as the text
            ' that getCampo returns.
            v_cantidad = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
            v_UnitarioTotal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Total"))
            v_UnitarioNeto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Neto"))
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado
    End Function

End Class
