' Stores and reads the rows of Productos_x_Items_Comprobantes_Compras, which link a product to a
' purchase-voucher item, and answers purchase-history questions about a product. The link's
' identifiers are held as strings in the v_ fields. nuevoProducto_x_Item_Comprobante_Compra clears
' them, and the set methods or the lookups fill them. guardarProducto_x_Item_Comprobante_Compra
' and the Long getters convert them back with CLng. Each database method assigns a new
' clsConectarPostgreSQL to conPostgreSQL, opens it, builds its SQL by concatenation into the
' shared query field, runs it and closes it. Only the two existence checks write MensajedeError,
' and the message stays until limpiarMensajedeError clears it.
Imports ClasesConexionGestionIntegral
Imports Microsoft.VisualBasic
Public Class clsProducto_x_Item_Comprobante_Compra
    Private util As clsUtilidades = New clsUtilidades

    ''' <summary>
    ''' Written only when an existence check finds a link. A check that finds nothing leaves the
    ''' previous message in place, so callers clear it with limpiarMensajedeError before a new check
    ''' if they read it afterwards.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Shared scratch buffer: each method rebuilds it from its first assignment, so no SQL carries
    ''' over between calls.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Identifiers are kept as strings even though the setters and getters pass them through CLng.
    ''' After nuevoProducto_x_Item_Comprobante_Compra they are empty, and CLng("") throws, so a
    ''' value must be set or loaded before any Long getter or the save reads it.
    ''' </summary>
    Dim v_id_producto_x_item_comprobante_compra As String
    Dim v_fk_id_item_comprobante_compra As String
    Dim v_fk_id_producto As String
    Dim v_des_producto As String
    Dim v_cod_producto As String

    ''' <summary>
    ''' Puts every field back to an empty string before a new link is filled through the setters.
    ''' </summary>
    Sub nuevoProducto_x_Item_Comprobante_Compra()
        'Iniciamos variables
        v_id_producto_x_item_comprobante_compra = ""
        v_des_producto = ""
        v_fk_id_producto = ""
        v_fk_id_item_comprobante_compra = ""
        v_cod_producto = ""
    End Sub

    ''' <summary>
    ''' Inserts one link from the two foreign-key fields only; the key column is not sent. Both
    ''' setters must have run first, because the CLng calls here run before openConection and throw
    ''' on an empty field. The result is whatever insercion reports.
    ''' </summary>
    Function guardarProducto_x_Item_Comprobante_Compra() As Boolean
        'Guardamos los datos del Producto_x_Item_Comprobante_Compra
        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO Productos_x_Items_Comprobantes_Compras "
        query = query & "(fk_id_producto, "
        query = query & "fk_id_item_comprobante_compra) "
        query = query & "VALUES (" & CLng(v_fk_id_producto) & ", "
        query = query & CLng(v_fk_id_item_comprobante_compra) & ") "

        Call conPostgreSQL.openConection("")
        guardarProducto_x_Item_Comprobante_Compra = conPostgreSQL.insercion(query)

        Call conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' CLng checks and rounds the text before it is stored back as a string. For example, "7.6" is
    ''' stored as "8", and non-numeric text throws here rather than at save time.
    ''' </summary>
    Public Sub setfk_id_producto(fk_id_producto As String)
        v_fk_id_producto = CLng(fk_id_producto)
    End Sub

    ''' <summary>
    ''' Same conversion as setfk_id_producto: the value is rounded to a whole number or rejected
    ''' before it is kept as text.
    ''' </summary>
    Public Sub setfk_id_item_comprobante_compra(fk_id_item_comprobante_compra As String)
        v_fk_id_item_comprobante_compra = CLng(fk_id_item_comprobante_compra)
    End Sub

    ''' <summary>
    ''' Loads one link by its own key, joined to Productos for the description; a link whose product
    ''' row is missing yields no row. v_cod_producto is not loaded here, and the fields are read
    ''' from conPostgreSQL after closeConection.
    ''' </summary>
    Public Sub getProducto_x_Item_Comprobante_Compra(id_producto_x_item_comprobante_compra As Long)
        'Buscamos los datos del producto_X_Item_comprobante_compra
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT picc.id_producto_x_item_comprobante_compra, "
        query = query & "picc.fk_id_producto, "
        query = query & "picc.fk_id_item_comprobante_compra, "
        query = query & "p.des_producto "
        query = query & "FROM Productos_x_Items_Comprobantes_Compras AS picc, "
        query = query & "Productos AS p "
        query = query & "WHERE picc.fk_id_producto = p.id_producto "
        query = query & "AND picc.id_producto_x_item_comprobante_compra = " & id_producto_x_item_comprobante_compra & " "

        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

        v_id_producto_x_item_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_Producto_x_item_comprobante_compra"))
        v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
        v_fk_id_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_comprobante_compra"))
        v_des_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))
    End Sub

    ''' <summary>
    ''' Takes a voucher-item id rather than a link id, and builds "code - description" from the
    ''' joined product. For example, code A1 and description Bolt give "A1 - Bolt". No class fields
    ''' change.
    ''' </summary>
    Public Function getcod_producto_y_des_producto_x_Item_Comprobante_Compra(id_item_comprobante_compra As Long) As String

        'Buscamos los datos del producto_X_Item_comprobante_compra
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "p.cod_producto, "
        query = query & "p.des_producto "
        query = query & "FROM Productos_x_Items_Comprobantes_Compras AS picc, "
        query = query & "Productos AS p "
        query = query & "WHERE picc.fk_id_producto = p.id_producto "
        query = query & "AND picc.fk_id_item_comprobante_compra = " & id_item_comprobante_compra & " "

        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

        Return util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_producto")) & " - " & util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto"))

    End Function

    ''' <summary>
    ''' Only getProducto_x_Item_Comprobante_Compra fills this field, so it must be called before
    ''' this getter.
    ''' </summary>
    Public Function getid_producto_x_item_comprobante_compra() As Long
        Return CLng(v_id_producto_x_item_comprobante_compra)
    End Function

    Public Function getdes_producto() As String
        Return v_des_producto
    End Function

    ''' <summary>
    ''' Returns the product key loaded or set earlier; CLng throws if the field is still empty.
    ''' </summary>
    Public Function getfk_id_producto() As Long
        Return CLng(v_fk_id_producto)
    End Function

    Public Function getfk_id_item_comprobante_compra() As Long
        Return CLng(v_fk_id_item_comprobante_compra)
    End Function

    'Tambien eliminamos el productoXItemComprobanteCompra

    Public Function eliminarProducto_x_Item_Comprobante_Compra(idItem_comprobante_compra As Long) As Boolean

        ' Deletes every link of the given voucher item, not one link by its own key, and returns
        ' what eliminacion reports.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Productos_x_Items_Comprobantes_Compras "
        query = query & "WHERE (fk_id_item_comprobante_compra = " & idItem_comprobante_compra & ") "

        eliminarProducto_x_Item_Comprobante_Compra = conPostgreSQL.eliminacion(query)

        Call conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' True when any link references the product, and then the stock-adjustment message is left in
    ''' MensajedeError. The rows are only tested with estaVacio; none of their data is read.
    ''' </summary>
    Public Function existeProducto_en_Item_Comprobante_Compra(idProducto As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos_x_Items_Comprobantes_Compras "
        query = query & "WHERE (fk_id_producto = " & idProducto & ") "

        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_en_Item_Comprobante_Compra = False
        Else
            existeProducto_en_Item_Comprobante_Compra = True
            MensajedeError = "El Producto esta relacionado a algun Ajuste de Stock  !!"
        End If

        Call conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same test keyed by voucher item. On a hit it also copies the product and item ids from the
    ''' result into the fields, so getfk_id_producto works afterwards. On a miss those fields keep
    ''' their previous values.
    ''' </summary>
    Public Function existeProducto_x_Item_Comprobante_Compra(idItemCC As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Productos_x_Items_Comprobantes_Compras "
        query = query & "WHERE (fk_id_item_comprobante_compra = " & idItemCC & ") "

        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProducto_x_Item_Comprobante_Compra = False
        Else
            existeProducto_x_Item_Comprobante_Compra = True
            'Para resolver el ajuste invertido - IDPoducto_X_Item_CompraBase
            v_fk_id_producto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto"))
            v_fk_id_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_item_comprobante_compra"))
            MensajedeError = "El Producto esta relacionado a algun Ajuste de Stock  !!"
        End If

        Call conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns the unit cost of the product on its latest purchase. Only active vouchers whose type
    ''' has es_nc false are considered, and the result is 0 when nothing matches.
    ''' </summary>
    Public Function traerNetoUltimaCompra_x_IDProducto_hastaFechaVenta(idProducto As Long, fechaHasta As String) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        ' Each percentage is added on top of the amount before it. Example: neto 100 with item
        ' percent 10 gives 110. Voucher percent 5 adds 5.5, giving 115.5. Prompt-payment percent 2
        ' adds 2.31, giving 117.81. imp_int 3 then gives 120.81.
        query = query & "(((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "(cc.porcentaje_descuento_pago_termino * "
        query = query & "(((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))/100) "
        query = query & "+ "
        query = query & "((icc.imp_int_item_comprobante_compra)) "
        query = query & " AS ""Total"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "Productos_x_Items_Comprobantes_Compras AS picc, "
        query = query & "Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        query = query & "AND picc.fk_id_producto = " & idProducto & " "
        query = query & "AND tcc.es_nc = 'false' "
        query = query & "AND cc.fec_comprobante_compra = "
        ' The inner query picks the latest date of any voucher holding this product, without
        ' checking its state or type. If the voucher on that date is inactive or a credit note,
        ' the outer filters reject it and the function returns 0.
        query = query & "(SELECT MAX(cco.fec_comprobante_compra) "
        query = query & "FROM comprobantes_compras as cco, "
        query = query & "items_comprobantes_compras AS icco, "
        query = query & "productos_x_items_comprobantes_compras AS picco "
        query = query & "WHERE icco.fk_id_comprobante_compra = cco.id_comprobante_compra "
        query = query & "AND picco.fk_id_item_comprobante_compra = icco.id_item_comprobante_compra "
        query = query & "AND picco.fk_id_producto = " & idProducto & " "
        ' With a date, the cutoff is strictly before midnight of that day, so a purchase on the
        ' fechaHasta day itself is not counted. An empty string removes the upper bound. CDate
        ' reads the text in the current culture.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND cco.fec_comprobante_compra < '" & fechaHasta & "' "
        End If
        query = query & ") "
        ' Within the chosen voucher, only the item with the highest id carrying this product is
        ' priced, leaving one row per voucher.
        query = query & "AND icc.id_item_comprobante_compra = "
        query = query & "(SELECT MAX(icco.id_item_comprobante_compra) "
        query = query & "FROM comprobantes_compras as cco, "
        query = query & "items_comprobantes_compras AS icco, "
        query = query & "productos_x_items_comprobantes_compras AS picco "
        query = query & "WHERE icco.fk_id_comprobante_compra = cco.id_comprobante_compra "
        query = query & "AND icco.fk_id_comprobante_compra = icc.fk_id_comprobante_compra "
        query = query & "AND picco.fk_id_item_comprobante_compra = icco.id_item_comprobante_compra "
        query = query & "AND picco.fk_id_producto = " & idProducto & " "
        query = query & ") "
        ' Keeps a single row when several vouchers fall on the same latest date.
        query = query & "limit 1"

        Call conPostgreSQL.consultas(query)

        ' An empty result means no purchase before the cutoff, and 0 is returned.
        If Not (conPostgreSQL.estaVacio) Then
            traerNetoUltimaCompra_x_IDProducto_hastaFechaVenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            traerNetoUltimaCompra_x_IDProducto_hastaFechaVenta = 0
        End If

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Uses the same voucher and item selection as
    ''' traerNetoUltimaCompra_x_IDProducto_hastaFechaVenta. Here fechaHasta is required, because the
    ''' CDate call runs unconditionally and throws on an empty string before the query is sent.
    ''' </summary>
    Public Function traerFechaUltimaCompra_x_IDProducto_hastaFechaVenta(idProducto As Long, fechaHasta As String) As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "Productos_x_Items_Comprobantes_Compras AS picc, "
        query = query & "Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        query = query & "AND picc.fk_id_producto = " & idProducto & " "
        query = query & "AND tcc.es_nc = 'false' "
        query = query & "AND cc.fec_comprobante_compra = "
        query = query & "(SELECT MAX(cco.fec_comprobante_compra) "
        query = query & "FROM comprobantes_compras as cco, "
        query = query & "items_comprobantes_compras AS icco, "
        query = query & "productos_x_items_comprobantes_compras AS picco "
        query = query & "WHERE icco.fk_id_comprobante_compra = cco.id_comprobante_compra "
        query = query & "AND picco.fk_id_item_comprobante_compra = icco.id_item_comprobante_compra "
        query = query & "AND picco.fk_id_producto = " & idProducto & " "
        ' Midnight of the given day is again the exclusive limit, so purchases on that day are
        ' left out.
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
        query = query & "AND cco.fec_comprobante_compra < '" & fechaHasta & "' "
        query = query & ") "
        query = query & "AND icc.id_item_comprobante_compra = "
        query = query & "(SELECT MAX(icco.id_item_comprobante_compra) "
        query = query & "FROM comprobantes_compras as cco, "
        query = query & "items_comprobantes_compras AS icco, "
        query = query & "productos_x_items_comprobantes_compras AS picco "
        query = query & "WHERE icco.fk_id_comprobante_compra = cco.id_comprobante_compra "
        query = query & "AND icco.fk_id_comprobante_compra = icc.fk_id_comprobante_compra "
        query = query & "AND picco.fk_id_item_comprobante_compra = icco.id_item_comprobante_compra "
        query = query & "AND picco.fk_id_producto = " & idProducto & " "
        query = query & ") "
        query = query & "limit 1"

        Call conPostgreSQL.consultas(query)

        If Not (conPostgreSQL.estaVacio) Then
            ' The stored date comes back reformatted as day/month/year text; an empty string means
            ' no purchase was found.
            traerFechaUltimaCompra_x_IDProducto_hastaFechaVenta = Format(CDate(util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))), "dd/MM/yyyy")
        Else
            traerFechaUltimaCompra_x_IDProducto_hastaFechaVenta = ""
        End If

        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Adds up item quantities of a product bought from one supplier on active vouchers. es_nc is
    ''' not tested here, so credit-note vouchers are summed like any other type.
    ''' </summary>
    Public Function traerCantidadCompradaPorProveedorEntreFecha(idProducto As Long, idProveedor As Long, fechaDesde As String, fechaHasta As String) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(icc.can_item_comprobante_compra) AS ""Cantidad"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "Productos_x_Items_Comprobantes_Compras AS picc, "
        query = query & "Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        query = query & "AND picc.fk_id_producto = " & idProducto & " "
        query = query & "AND cc.fk_id_proveedor = " & idProveedor & " "
        ' The range applies only when both dates are given; if either is empty, every date counts.
        ' fechaHasta is pushed to 23:59:59 so its whole day is included. fechaDesde starts at
        ' 00:00:00, so a single-day range covers that full day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        Call conPostgreSQL.consultas(query)

        ' SUM without GROUP BY returns one row even when nothing matches, with a NULL total. That
        ' case therefore goes through obtenerNumeroNoNulo rather than the Else branch.
        If Not (conPostgreSQL.estaVacio) Then
            traerCantidadCompradaPorProveedorEntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidadCompradaPorProveedorEntreFecha = 0
        End If

        Call conPostgreSQL.closeConection()
    End Function

End Class
