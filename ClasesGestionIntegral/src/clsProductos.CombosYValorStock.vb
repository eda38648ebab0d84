' Reads product data from PostgreSQL for combo boxes, per-deposit stock thresholds, comparison
' lists and the money value of stock on hand. Each query method follows the same steps: it assigns
' a new clsConectarPostgreSQL to the shared conPostgreSQL field, opens it, builds SQL text in the
' shared query field, runs it and closes the connection. Methods that call consultas also leave
' their result on conPostgreSQL. The helpers siguiente, estaVacio, primero and CantidadRegistros
' read that result, so they report on whichever such method ran last. The three stock-value
' methods share one net-quantity formula and differ only in currency conversion and an optional
' date cutoff.
Imports System.Data.DataSet
Imports ClasesConexionGestionIntegral.clsConectarPostgreSQL
Partial Public Class clsProductos

#Region "GET"

    ''' <summary>
    ''' Returns one row per deposit, even for deposits where the product has no threshold row,
    ''' because the values come from correlated scalar subqueries instead of a join. idProducto is
    ''' concatenated as a number into both subqueries. Each subquery may match at most one row per
    ''' product and deposit, because PostgreSQL raises an error when a scalar subquery returns more
    ''' than one row.
    ''' </summary>
    Public Function getProductoEnDepositos_DataSet(ByVal idProducto As Long) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT pd.id_producto_deposito AS ""ID"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "
        ' Coalesce turns a missing Productos_Stock_Depositos row into 0, so a deposit with no
        ' configured minimum shows 0 rather than NULL, and the same applies to the ideal value
        ' below.
        query &= "Coalesce( "
        query &= "(SELECT psd.stock_minimo_deposito "
        query &= "FROM Productos_Stock_Depositos psd "
        query &= "WHERE psd.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND psd.fk_id_producto = " & idProducto & ") "
        query &= ",0) AS ""Mínimo"", "
        query &= "Coalesce( "
        query &= "(SELECT psd.stock_ideal_deposito "
        query &= "FROM Productos_Stock_Depositos psd "
        query &= "WHERE psd.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND psd.fk_id_producto = " & idProducto & ") "
        query &= ",0) AS ""Ideal"", "
        ' Stock is the constant 0.0 on every row; this query calculates no stock and only provides
        ' the column in the returned set.
        query &= "0.0 as ""Stock"" "
        query &= "FROM Productos_Depositos pd "
        query &= "ORDER BY pd.des_producto_deposito ASC "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' DISTINCT covers the code and id pair, and id_producto identifies each product, so a
    ''' comparison code shared by several products appears once per product. The highest id comes
    ''' first.
    ''' </summary>
    Public Function getCodigos_Comparativas_de_Productos_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.cod_comparativa AS ""Codigo"", p.id_producto  "
        query &= "FROM Productos p "
        query &= "ORDER BY p.id_producto DESC  "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' This has the same shape as the comparison-code list but uses cod_producto, so codes repeated
    ''' across products remain and the newest id comes first.
    ''' </summary>
    Public Function getCodigos_de_Productos_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.cod_producto AS ""Codigo"", p.id_producto  "
        query &= "FROM Productos p "
        query &= "ORDER BY p.id_producto DESC  "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' DISTINCT here covers only the description, so products with identical descriptions collapse
    ''' into one row, sorted alphabetically. No id is returned that would map a row back to a
    ''' product.
    ''' </summary>
    Public Function getDescripciones_de_Productos_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.des_producto AS ""Descripción"" "
        query &= "FROM Productos p "
        query &= "ORDER BY p.des_producto "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Returns each distinct product code once, sorted as text, so unlike
    ''' getCodigos_de_Productos_DataSet duplicate codes collapse. Text order means 'A10' sorts
    ''' before 'A9'.
    ''' </summary>
    Public Function getCodigos_de_Productos_Ordenados_x_Codigo_DataSet() As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT DISTINCT p.cod_producto AS ""Codigo"" "
        query &= "FROM Productos p "
        query &= "ORDER BY p.cod_producto "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Builds the product list for combos. Each filter is added only when its parameter differs
    ''' from its default of 0 or an empty string, so a call with just the two required arguments
    ''' returns all non-discontinued products of every type. The returned columns are ID, Código,
    ''' Detalle and DetalleCodigoDescripcion.
    ''' </summary>
    Public Function getProductos_para_combo_DataSet(ByVal traerDiscontinuados As Boolean,
                                                    ByVal mostrarPresentacion As Boolean,
                                                    Optional ByVal strIncluirVentas As String = "",
                                                    Optional ByVal strIncluirCompras As String = "",
                                                    Optional ByVal strIncluirMateriasPrimas As String = "",
                                                    Optional IDTipoProducto As Long = 0,
                                                    Optional ByVal strOrden As String = "",
                                                    Optional ByVal Filtro As String = "",
                                                    Optional ByVal IDProducto As Long = 0,
                                                    Optional ByVal boolMostrarEAN As Boolean = False) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally closes the connection after a normal Return and also when building or
        ' running the query throws, for example when CBool cannot convert one of the string flags.
        Try

        ' Detalle is description, " - ", code or EAN, then optionally " " and presentation. For
        ' example, "Tornillo", "T10" and "x100" give "Tornillo - T10 x100". A NULL EAN or
        ' presentation counts as empty text.
        query = "SELECT "
        query &= "p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto "
        query &= " || "
        query &= "' - '"
        ' With boolMostrarEAN the EAN takes the code's place in Detalle; the code still fills
        ' Código and DetalleCodigoDescripcion.
        If boolMostrarEAN = False Then
            query &= " || "
            query &= "p.cod_producto "
        Else
            query &= " || "
            query &= "COALESCE(p.ean_producto, '') "
        End If
        If mostrarPresentacion = True Then
            query &= " || "
            query &= "' '"
            query &= " || "
            query &= "COALESCE(p.pre_producto, '') "
        End If
        query &= "AS ""Detalle"", "
        ' DetalleCodigoDescripcion puts the code first, as in 'T10 - Tornillo'. cod_producto and
        ' des_producto are not wrapped in COALESCE, so if either is NULL the || operator makes
        ' this column NULL, and Detalle becomes NULL in the same way.
        query &= "p.cod_producto "
        query &= " || "
        query &= "' - '"
        query &= " || "
        query &= "p.des_producto "
        query &= "AS ""DetalleCodigoDescripcion"" "
        ' The comma join plus the WHERE condition acts as an inner join, so a product whose
        ' fk_id_producto_tipo matches no Productos_Tipos row is never listed.
        query &= "FROM Productos AS p, "
        query &= "Productos_Tipos AS pt "
        query &= "WHERE p.fk_id_producto_tipo = pt.id_producto_tipo "

        ' IDProducto narrows the list to one product and is combined with any other filters that
        ' apply.
        If IDProducto <> 0 Then
            query &= "AND p.id_producto = " & IDProducto & " "
        End If

        If IDTipoProducto <> 0 Then
            query &= "AND pt.id_producto_tipo = " & IDTipoProducto & " "
        End If

        ' Only False adds a condition. VB turns the Boolean into the text False, giving
        ' discontinuado = 'False', which PostgreSQL reads as a boolean. With True no condition is
        ' added, so discontinued and active products both appear.
        If traerDiscontinuados = False Then
            query &= "AND p.discontinuado = '" & traerDiscontinuados & "' "
        End If

        ' These three flags are strings so that an empty value can mean no filter. A non-empty
        ' value goes through CBool, so 'True', 'False' or a number all work, and the resulting
        ' Boolean is written into the SQL as True or False. Text that CBool cannot convert throws
        ' InvalidCastException, which only the Finally handles.
        If strIncluirCompras <> "" Then
            query &= "AND pt.incluir_compras = " & CBool(strIncluirCompras) & " "
        End If

        If strIncluirVentas <> "" Then
            query &= "AND pt.incluir_ventas = " & CBool(strIncluirVentas) & " "
        End If

        If strIncluirMateriasPrimas <> "" Then
            query &= "AND pt.es_materia_prima = " & CBool(strIncluirMateriasPrimas) & " "
        End If

        ' Single quotes are doubled before the text is wrapped in %, so 4' becomes %4''% inside
        ' the literal. ILIKE makes the match case-insensitive. The four OR branches share one pair
        ' of parentheses, so the OR stays inside the preceding AND conditions.
        If Filtro <> "" Then
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            query &= "AND ((p.des_producto ILIKE '" & Filtro & "') "
            query &= "or (p.cod_producto ILIKE '" & Filtro & "') "
            query &= "or (p.obs_producto ILIKE '" & Filtro & "') "
            query &= "or (p.pre_producto ILIKE '" & Filtro & "')) "
        End If

        ' Only the exact text Código sorts by code; Detalle, an empty string or any other value
        ' sorts by description.
        Select Case strOrden
            Case "Código"
                query &= "ORDER BY p.cod_producto"
            Case "Detalle"
                query &= "ORDER BY p.des_producto"
            Case Else
                query &= "ORDER BY p.des_producto"
        End Select

        ' consultas runs the query on the shared connection so that its rows stay available to
        ' siguiente, estaVacio, primero and CantidadRegistros. consultas_DataSet then runs the
        ' same text again to produce the DataSet that is returned.
        conPostgreSQL.consultas(query)

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return ds
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists products whose cod_agrupamiento_stock equals strCod once the stored value is trimmed.
    ''' strCod itself is not trimmed, so a value passed with surrounding spaces matches nothing.
    ''' Quotes in strCod are doubled before it goes into the literal. As in the combo query,
    ''' consultas leaves the rows on conPostgreSQL and consultas_DataSet builds the returned set.
    ''' </summary>
    Public Function getProductos_Agrupados_Stock_DataSet(ByVal strCod As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_producto AS ""ID"", "
        query &= "p.cod_producto AS ""Código"", "
        query &= "p.des_producto AS ""Detalle"" "
        query &= "FROM Productos AS p "
        query &= "WHERE TRIM(p.cod_agrupamiento_stock) = '" & Replace(strCod, "'", "''") & "' "
        query &= "ORDER BY p.cod_producto"

        conPostgreSQL.consultas(query)

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' These four helpers read the shared conPostgreSQL field, so they describe the result of the
    ''' most recent query method that called consultas, such as getProductos_para_combo_DataSet or
    ''' getProductos_Agrupados_Stock_DataSet.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Calculates the total money value of stock: for each product, cost times net quantity, summed
    ''' over all products. Net quantity starts from stock adjustments, subtracts sales invoices,
    ''' adds purchase invoices, subtracts sales delivery notes and transit notes, adds purchase
    ''' delivery notes, then subtracts and adds the transfer total. For example, cost 10,
    ''' adjustments 5, invoiced sales 2, invoiced purchases 3 and no other movements give 10 × (5 −
    ''' 2 + 3) = 60.
    ''' </summary>
    Public Function traerImporteStockProductos() As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Each movement total is a correlated subquery wrapped in Coalesce, so a product with no
        ' rows in a movement table adds 0 for that term instead of making its whole value NULL.
        query = "SELECT SUM("
        query &= "p.costo_producto "
        query &= "* "
        query &= "("
        query &= "Coalesce( "
        query &= "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query &= "FROM productos_ajustes_stock pas "
        query &= "WHERE pas.fk_id_producto = p.id_producto "
        query &= ") "
        query &= ",0) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icv.can_item_comprobante_venta) "
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "productos_x_items_comprobantes_ventas AS picv, "
        query &= "comprobantes_ventas AS cv, "
        query &= "tipos_comprobantes_ventas AS tcv "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND picv.fk_id_producto = p.id_producto "
        ' Sales reduce stock here only when the invoice flag cv.stock and its type flag tcv.stock
        ' are both True; purchases below use the same pair of flags.
        query &= "AND cv.stock = True "
        query &= "AND tcv.stock = True "
        query &= "AND cv.estado_comprobante_venta = 'activo') "
        query &= ",0) "
        query &= " + "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icc.can_item_comprobante_compra)  "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "productos_x_items_comprobantes_compras AS picc, "
        query &= "comprobantes_compras AS cc, "
        query &= "tipos_comprobantes_compras AS tcc "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra  "
        query &= "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query &= "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND picc.fk_id_producto = p.id_producto "
        query &= "AND cc.estado_comprobante_compra = 'activo'  "
        query &= "AND cc.stock = True "
        query &= "AND tcc.stock = True) "
        query &= ",0) "
        query &= " - "

        query &= "Coalesce( "
        query &= "(SELECT SUM(icv.can_item_remito_venta) "
        query &= "FROM Items_remitos_Ventas AS icv, "
        query &= "productos_x_items_remitos_ventas AS picv, "
        query &= "remitos_ventas AS cv "
        query &= "WHERE icv.fk_id_remito_venta = cv.id_remito_venta "
        query &= "AND icv.id_item_remito_venta = picv.fk_id_item_remito_venta "
        query &= "AND picv.fk_id_producto = p.id_producto "
        query &= "AND cv.descuenta_stock = True "
        ' Sales delivery notes are excluded only by the status text ANULADO, while invoices and
        ' purchase notes need the exact text activo; PostgreSQL compares these strings
        ' case-sensitively.
        query &= "AND cv.estado_remito_venta <> 'ANULADO') "
        query &= ",0) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(irt.can_item_remito_transito) "
        query &= "FROM Items_Remitos_Transito AS irt, "
        query &= "productos_x_items_remitos_transito AS pirt, "
        query &= "remitos_transito AS rt "
        query &= "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query &= "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query &= "AND pirt.fk_id_producto =  p.id_producto "
        query &= "And rt.stock = True "
        query &= ") "
        query &= ",0) "
        query &= " + "

        query &= "Coalesce( "
        query &= "(SELECT SUM(icc.can_item_remito_compra)  "
        query &= "FROM Items_remitos_Compras AS icc, "
        query &= "productos_x_items_remitos_compras AS picc, "
        query &= "remitos_compras AS cc "
        query &= "WHERE icc.fk_id_remito_compra = cc.id_remito_compra  "
        query &= "AND icc.id_item_remito_compra = picc.fk_id_item_remito_compra "
        query &= "AND picc.fk_id_producto = p.id_producto "
        query &= "AND cc.estado_remito_compra = 'activo'  "
        query &= "AND cc.suma_stock = True) "
        query &= ",0) "
        query &= " - "

        query &= "Coalesce( "
        query &= "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query &= "FROM productos_transferencias_stock AS pts "
        query &= "WHERE pts.fk_id_producto = p.id_producto "
        query &= ") "
        query &= ",0) "
        query &= " + "
        query &= "Coalesce( "
        query &= "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query &= "FROM productos_transferencias_stock AS pts "
        query &= "WHERE pts.fk_id_producto = p.id_producto "
        query &= ") "
        query &= ",0) "
        query &= ")) as ""Importe"" "
        ' There is no currency join here, so costo_producto is used as stored, unlike the two date
        ' variants, which multiply it by m.imp_moneda_precio.
        query &= "FROM Productos p "

        ' consultas leaves the single aggregate row on conPostgreSQL for getCampo to read. SUM
        ' over zero products still yields one row, holding NULL, and the value passes through
        ' util.obtenerNumeroNoNulo before CDbl.
        conPostgreSQL.consultas(query)

        Dim dblImporte As Double
        ' The 0 fallback covers the case where the connection reports no row at all.
        If conPostgreSQL.estaVacio = False Then
            dblImporte = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            dblImporte = 0
        End If

        conPostgreSQL.closeConection()

        Return dblImporte

    End Function

    ''' <summary>
    ''' Uses the same net-quantity formula as traerImporteStockProductos, but converts cost through
    ''' the product's currency and can limit every movement to a cutoff date. An empty strDesdeFecha
    ''' skips all date conditions and gives the full value in converted currency.
    ''' </summary>
    Public Function traerImporteStockProductosDesdeFecha(ByVal strDesdeFecha As String) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        If strDesdeFecha <> "" Then
            ' CDate parses the text with the current culture and throws if it is not a date. The
            ' result is rewritten as yyyy-MM-dd 00:00:00, so the cutoff is the start of that day
            ' and later movements on that day fail each <= condition.
            strDesdeFecha = Format(CDate(strDesdeFecha), "yyyy-MM-dd") & " 00:00:00"
        End If

        query = "SELECT SUM("
        ' Multiplying by m.imp_moneda_precio converts each product's cost. The Monedas join at the
        ' end is an inner join, so a product whose fk_id_moneda matches no Monedas row drops out
        ' of the sum.
        query &= "(p.costo_producto * m.imp_moneda_precio) "
        query &= "* "
        query &= "("
        query &= "Coalesce( "
        query &= "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query &= "FROM productos_ajustes_stock pas "
        query &= "WHERE pas.fk_id_producto = p.id_producto "
        ' The same cutoff is applied to each movement table's own date column, so every term
        ' describes the same moment.
        If strDesdeFecha <> "" Then
            query &= "AND pas.fec_producto_ajuste_stock <= '" & strDesdeFecha & "' "
        End If
        query &= ") "
        query &= ",0) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icv.can_item_comprobante_venta) "
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "productos_x_items_comprobantes_ventas AS picv, "
        query &= "comprobantes_ventas AS cv, "
        query &= "tipos_comprobantes_ventas AS tcv "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND picv.fk_id_producto = p.id_producto "
        query &= "AND cv.stock = True "
        query &= "AND tcv.stock = True "
        If strDesdeFecha <> "" Then
            query &= "AND cv.fec_comprobante_venta <= '" & strDesdeFecha & "' "
        End If
        query &= "AND cv.estado_comprobante_venta = 'activo') "
        query &= ",0) "
        query &= " + "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icc.can_item_comprobante_compra)  "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "productos_x_items_comprobantes_compras AS picc, "
        query &= "comprobantes_compras AS cc, "
        query &= "tipos_comprobantes_compras AS tcc "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra  "
        query &= "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query &= "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND picc.fk_id_producto = p.id_producto "
        If strDesdeFecha <> "" Then
            query &= "AND cc.fec_comprobante_compra <= '" & strDesdeFecha & "' "
        End If
        query &= "AND cc.estado_comprobante_compra = 'activo'  "
        query &= "AND cc.stock = True "
        query &= "AND tcc.stock = True) "
        query &= ",0) "
        query &= " - "

        query &= "Coalesce( "
        query &= "(SELECT SUM(icv.can_item_remito_venta) "
        query &= "FROM Items_remitos_Ventas AS icv, "
        query &= "productos_x_items_remitos_ventas AS picv, "
        query &= "remitos_ventas AS cv "
        query &= "WHERE icv.fk_id_remito_venta = cv.id_remito_venta "
        query &= "AND icv.id_item_remito_venta = picv.fk_id_item_remito_venta "
        query &= "AND picv.fk_id_producto = p.id_producto "
        query &= "AND cv.descuenta_stock = True "
        If strDesdeFecha <> "" Then
            query &= "AND cv.fec_remito_venta <= '" & strDesdeFecha & "' "
        End If
        query &= "AND cv.estado_remito_venta <> 'ANULADO') "
        query &= ",0) "

        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(irt.can_item_remito_transito) "
        query &= "FROM Items_Remitos_Transito AS irt, "
        query &= "productos_x_items_remitos_transito AS pirt, "
        query &= "remitos_transito AS rt "
        query &= "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query &= "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query &= "AND pirt.fk_id_producto =  p.id_producto "
        If strDesdeFecha <> "" Then
            query &= "AND rt.fec_remito_transito <= '" & strDesdeFecha & "' "
        End If
        query &= "And rt.stock = True "
        query &= ") "
        query &= ",0) "
        query &= " + "

        query &= "Coalesce( "
        query &= "(SELECT SUM(icc.can_item_remito_compra)  "
        query &= "FROM Items_remitos_Compras AS icc, "
        query &= "productos_x_items_remitos_compras AS picc, "
        query &= "remitos_compras AS cc "
        query &= "WHERE icc.fk_id_remito_compra = cc.id_remito_compra  "
        query &= "AND icc.id_item_remito_compra = picc.fk_id_item_remito_compra "
        query &= "AND picc.fk_id_producto = p.id_producto "
        query &= "AND cc.estado_remito_compra = 'activo'  "
        If strDesdeFecha <> "" Then
            query &= "AND cc.fec_remito_compra <= '" & strDesdeFecha & "' "
        End If
        query &= "AND cc.suma_stock = True) "
        query &= ",0) "
        query &= " - "

        query &= "Coalesce( "
        query &= "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query &= "FROM productos_transferencias_stock AS pts "
        query &= "WHERE pts.fk_id_producto = p.id_producto "
        If strDesdeFecha <> "" Then
            query &= "AND pts.fec_producto_transferencia_stock <= '" & strDesdeFecha & "' "
        End If
        query &= ") "
        query &= ",0) "
        query &= " + "
        query &= "Coalesce( "
        query &= "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query &= "FROM productos_transferencias_stock AS pts "
        query &= "WHERE pts.fk_id_producto = p.id_producto "
        If strDesdeFecha <> "" Then
            query &= "AND pts.fec_producto_transferencia_stock <= '" & strDesdeFecha & "' "
        End If
        query &= ") "
        query &= ",0) "
        query &= ")) as ""Importe"" "
        query &= "FROM Productos p, "
        query &= "Monedas m "
        query &= "wHERE p.fk_id_moneda = m.id_moneda "

        ' The Finally below closes the connection after the Return, and also if parsing the date
        ' or running the query throws.
        conPostgreSQL.consultas(query)

        Dim dblImporte As Double
        If conPostgreSQL.estaVacio = False Then
            dblImporte = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            dblImporte = 0
        End If

        Return dblImporte
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Differs from traerImporteStockProductosDesdeFecha only in the time appended to the date. For
    ''' a given day, that method counts movements up to 00:00:00 while this one counts up to
    ''' 23:59:59, so movements during that day are included only here.
    ''' </summary>
    Public Function traerImporteStockProductosHastaFecha(ByVal strHastaFecha As String) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        If strHastaFecha <> "" Then
            ' Date text that CDate cannot parse throws here; the Finally still closes the
            ' connection.
            strHastaFecha = Format(CDate(strHastaFecha), "yyyy-MM-dd") & " 23:59:59"
        End If

        query = "SELECT SUM("
        query &= "(p.costo_producto * m.imp_moneda_precio) "
        query &= "* "
        query &= "("
        query &= "Coalesce( "
        query &= "(SELECT SUM(pas.can_producto_ajuste_stock) "
        query &= "FROM productos_ajustes_stock pas "
        query &= "WHERE pas.fk_id_producto = p.id_producto "
        If strHastaFecha <> "" Then
            query &= "AND pas.fec_producto_ajuste_stock <= '" & strHastaFecha & "' "
        End If
        query &= ") "
        query &= ",0) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icv.can_item_comprobante_venta) "
        query &= "FROM Items_Comprobantes_Ventas AS icv, "
        query &= "productos_x_items_comprobantes_ventas AS picv, "
        query &= "comprobantes_ventas AS cv, "
        query &= "tipos_comprobantes_ventas AS tcv "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.id_item_comprobante_venta = picv.fk_id_item_comprobante_venta "
        query &= "AND cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND picv.fk_id_producto = p.id_producto "
        query &= "AND cv.stock = True "
        query &= "AND tcv.stock = True "
        If strHastaFecha <> "" Then
            query &= "AND cv.fec_comprobante_venta <= '" & strHastaFecha & "' "
        End If
        query &= "AND cv.estado_comprobante_venta = 'activo') "
        query &= ",0) "
        query &= " + "
        query &= "Coalesce( "
        query &= "(SELECT SUM(icc.can_item_comprobante_compra)  "
        query &= "FROM Items_Comprobantes_Compras AS icc, "
        query &= "productos_x_items_comprobantes_compras AS picc, "
        query &= "comprobantes_compras AS cc, "
        query &= "tipos_comprobantes_compras AS tcc "
        query &= "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra  "
        query &= "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query &= "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query &= "AND picc.fk_id_producto = p.id_producto "
        If strHastaFecha <> "" Then
            query &= "AND cc.fec_comprobante_compra <= '" & strHastaFecha & "' "
        End If
        query &= "AND cc.estado_comprobante_compra = 'activo'  "
        query &= "AND cc.stock = True "
        query &= "AND tcc.stock = True) "
        query &= ",0) "
        query &= " - "

        query &= "Coalesce( "
        query &= "(SELECT SUM(icv.can_item_remito_venta) "
        query &= "FROM Items_remitos_Ventas AS icv, "
        query &= "productos_x_items_remitos_ventas AS picv, "
        query &= "remitos_ventas AS cv "
        query &= "WHERE icv.fk_id_remito_venta = cv.id_remito_venta "
        query &= "AND icv.id_item_remito_venta = picv.fk_id_item_remito_venta "
        query &= "AND picv.fk_id_producto = p.id_producto "
        query &= "AND cv.descuenta_stock = True "
        If strHastaFecha <> "" Then
            query &= "AND cv.fec_remito_venta <= '" & strHastaFecha & "' "
        End If
        query &= "AND cv.estado_remito_venta <> 'ANULADO') "
        query &= ",0) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(irt.can_item_remito_transito) "
        query &= "FROM Items_Remitos_Transito AS irt, "
        query &= "productos_x_items_remitos_transito AS pirt, "
        query &= "remitos_transito AS rt "
        query &= "WHERE irt.fk_id_remito_transito = rt.id_remito_transito "
        query &= "AND irt.id_item_remito_transito = pirt.fk_id_item_remito_transito "
        query &= "AND pirt.fk_id_producto =  p.id_producto "
        If strHastaFecha <> "" Then
            query &= "AND rt.fec_remito_transito <= '" & strHastaFecha & "' "
        End If
        query &= "And rt.stock = True "
        query &= ") "
        query &= ",0) "
        query &= " + "

        query &= "Coalesce( "
        query &= "(SELECT SUM(icc.can_item_remito_compra)  "
        query &= "FROM Items_remitos_Compras AS icc, "
        query &= "productos_x_items_remitos_compras AS picc, "
        query &= "remitos_compras AS cc "
        query &= "WHERE icc.fk_id_remito_compra = cc.id_remito_compra  "
        query &= "AND icc.id_item_remito_compra = picc.fk_id_item_remito_compra "
        query &= "AND picc.fk_id_producto = p.id_producto "
        query &= "AND cc.estado_remito_compra = 'activo'  "
        If strHastaFecha <> "" Then
            query &= "AND cc.fec_remito_compra <= '" & strHastaFecha & "' "
        End If
        query &= "AND cc.suma_stock = True) "
        query &= ",0) "
        query &= " - "

        query &= "Coalesce( "
        query &= "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query &= "FROM productos_transferencias_stock AS pts "
        query &= "WHERE pts.fk_id_producto = p.id_producto "
        If strHastaFecha <> "" Then
            query &= "AND pts.fec_producto_transferencia_stock <= '" & strHastaFecha & "' "
        End If
        query &= ") "
        query &= ",0) "
        query &= " + "
        query &= "Coalesce( "
        query &= "(SELECT SUM(pts.can_producto_transferencia_stock)  "
        query &= "FROM productos_transferencias_stock AS pts "
        query &= "WHERE pts.fk_id_producto = p.id_producto "
        If strHastaFecha <> "" Then
            query &= "AND pts.fec_producto_transferencia_stock <= '" & strHastaFecha & "' "
        End If
        query &= ") "
        query &= ",0) "
        query &= ")) as ""Importe"" "
        query &= "FROM Productos p, "
        query &= "Monedas m "
        query &= "wHERE p.fk_id_moneda = m.id_moneda "

        conPostgreSQL.consultas(query)

        Dim dblImporte As Double
        If conPostgreSQL.estaVacio = False Then
            dblImporte = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            dblImporte = 0
        End If

        Return dblImporte
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Lists the suppliers offering products under one comparison code, with each product's
    ''' comparison cost, sorted by supplier name. cod_comparativa must match exactly once quotes are
    ''' doubled. Only products flagged incluir_en_comparativa and not discontinued are kept, and the
    ''' inner join to proveedores drops any product whose fk_id_proveedor matches no supplier.
    ''' </summary>
    Public Function getProductosComparativa_DataSet(ByVal strCodigoComparativa As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_producto AS ""ID"", "
        query &= "p.cod_comparativa AS ""Código Comparativa"", "
        query &= "p.costo_comparativa AS ""Costo Comparativa"", "
        query &= "pro.raz_soc_proveedor AS ""Proveedor"" "
        query &= "FROM Productos p, "
        query &= "proveedores AS pro "
        query &= "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND p.cod_comparativa = '" & Replace(strCodigoComparativa, "'", "''") & "' "
        query &= "AND p.incluir_en_comparativa = True "
        query &= "AND p.discontinuado = False "
        query &= "ORDER BY pro.raz_soc_proveedor "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return ds

    End Function

#End Region

End Class
