' Builds PostgreSQL queries over purchase-document items (Items_Comprobantes_Compras) and the
' documents, document types, suppliers, products, concepts and accounts they link to, and returns
' DataSets for grids or single Double totals. Each query method creates a new conPostgreSQL, opens
' it, assembles the SQL in the query field by string concatenation, runs it and closes the
' connection. The conPostgreSQL object left by the last query is what the column getters and the
' cursor methods (siguiente, primero, estaVacio, CantidadRegistros) read afterwards. Amounts
' repeat one line formula: quantity times net, adjusted by the item percentage and then by the
' document percentage, with IVA and internal taxes added where a total is built. Optional filters
' are switched off with 0 for ids, an empty string for text and -1 for the IVA rate. The totals,
' stock and ranking queries keep only documents in state 'activo', while the item listing reports
' do not filter on state.
Imports ClasesConexionGestionIntegral
Public Class clsItems_Comprobantes_Compras
    ''' <summary>
    ''' SQL text of the method currently running; every query method starts it with a plain
    ''' assignment before appending, so nothing from an earlier call carries over, but two calls
    ''' running at once on the same instance would overwrite each other's text.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Helper created once per instance by the constructor; scalar methods pass the read column
    ''' through obtenerNumeroNoNulo before returning it as Double, and the report methods call
    ''' esNumero to decide whether a comprobante-number filter is added at all.
    ''' </summary>
    Private util As clsUtilidades
    Public Sub New()
        util = New clsUtilidades()
    End Sub
    ''' <summary>
    ''' Returns the highest item id in the whole table as text, reading the single aggregate row
    ''' after the connection has been closed, so the value must still be readable from conPostgreSQL
    ''' once closeConection has run.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' MAX always produces exactly one row; on an empty table that row holds NULL rather than
        ' no row, so callers cannot tell an empty table apart by row count.
        query = "SELECT MAX(id_item_comprobante_compra) AS id_item_comprobante_compra FROM Items_Comprobantes_Compras"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return (conPostgreSQL.getCampo("id_item_comprobante_compra"))
    End Function
    ''' <summary>
    ''' Lists every item of one purchase document for a grid, with quoted aliases such as "ID",
    ''' "Cantidad", "IVA" and "Neto" that callers read by name, so renaming an alias changes the
    ''' DataSet column names they depend on.
    ''' </summary>
    Public Function getItems_Comprobantes_Compras_DataSet(ByVal idComprobanteCompra As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT icc.id_item_comprobante_compra AS ""ID"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"", "
        query = query & "icc.porc_iva_item_comprobante_compra AS ""IVA"", "
        query = query & "icc.imp_neto_item_comprobante_compra AS ""Neto"", "
        ' Correlated scalar subquery that turns the item's non-taxed type id into its description;
        ' when the item has no such type, or the id matches nothing, the column is NULL instead of
        ' dropping the row.
        query = query & "(SELECT tngc.des_tipo_no_gravado_compra "
        query = query & "FROM Tipos_No_Gravados_Compras AS tngc "
        query = query & "WHERE tngc.id_tipo_no_gravado_compra = icc.fk_id_tipo_no_gravado_compra) "
        query = query & "AS ""No Gravado"", "
        query = query & "icc.imp_int_item_comprobante_compra AS ""ImpInt"", "
        query = query & "icc.porc_desc_item_comprobante_compra AS ""DescRec"", "
        ' Both the account id and the plan id are returned next to their descriptions, so a caller
        ' can keep the ids for editing while showing the text columns.
        query = query & "icc.fk_id_cuenta_imputacion_item_compra AS ""IDCuenta"", "
        query = query & "ciic.des_cuenta_imputacion_item_compra AS ""Cuenta"", "
        query = query & "icc.fk_id_tipo_no_gravado_compra AS ""IDTipoNoGravado"", "
        query = query & "icc.fk_id_plan_de_cuenta AS ""IDPlanCuenta"", "
        ' The accounting-plan label is description, " - ", then code; with PostgreSQL's || a NULL
        ' in either part makes the whole "Cuenta Contable" value NULL.
        query = query & "pc.des_plan_de_cuenta "
        query = query & "|| ' - ' ||  "
        query = query & "pc.cod_plan_de_cuenta AS ""Cuenta Contable"" "
        ' The comma joins are inner joins through the WHERE conditions below, so an item whose
        ' imputation account or accounting plan id has no matching row is left out of the list
        ' entirely.
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "planes_de_cuentas AS pc, "
        query = query & "Cuentas_Imputacion_Items_Compras AS ciic "
        query = query & "WHERE icc.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query = query & "AND icc.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' idComprobanteCompra is a Long, so its concatenation writes only digits into the SQL; no
        ' quoting is needed for this numeric comparison.
        query = query & "AND icc.fk_id_comprobante_compra = " & idComprobanteCompra & " "
        ' Rows come out in ascending item id, which is the order the grid shows them in.
        query = query & "ORDER BY icc.id_item_comprobante_compra "
        getItems_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the grand total of one purchase document: items net with discounts, plus IVA, plus
    ''' internal taxes, plus the sum of its special regimes. Example: one item with quantity 2, net
    ''' 100, item percentage -10, document percentage 5, IVA 21 and internal tax 3 gives 200-20 =
    ''' 180, then 180+9 = 189, IVA 39.69, internal 6, total 234.69 before regimes.
    ''' </summary>
    Public Function getImporteTotalComprobante(ByVal idComprobante As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        ' First SUM is the discounted net: per item, q*n plus item% of q*n, then that base plus
        ' the document percentage of it; a negative percentage lowers the amount and a positive
        ' one raises it, since both are added.
        query = query & "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        ' Second SUM is the IVA: each item's discounted net from the first term times its own IVA
        ' percentage divided by 100, so items with different rates are taxed separately before
        ' adding.
        query = query & "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query & "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        ' Internal taxes are a per-unit amount, so they are multiplied by quantity and are not
        ' touched by either discount percentage.
        query = query & "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query & "+ "
        ' Special-regime amounts for the document are summed by a correlated subquery outside the
        ' SUMs, so they are added once per document and not once per item; Coalesce turns "no
        ' regimes" into 0 so the whole total does not become NULL.
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query & "FROM regimenes_especiales_x_comprobantes_compras AS recc "
        query = query & "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
        query = query & ", 0 ) "
        query = query & " AS ""Total"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "Comprobantes_Compras AS cc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND icc.fk_id_comprobante_compra = " & idComprobante & " "
        ' A document that is not 'activo', or that has no items, yields no row at all; this method
        ' reads "Total" without first checking estaVacio, so the value passed to
        ' obtenerNumeroNoNulo is whatever getCampo returns for an empty result.
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        ' Grouping by the document id lets the regime subquery refer to cc.id_comprobante_compra
        ' outside an aggregate; without it PostgreSQL rejects the query.
        query = query & "GROUP BY cc.id_comprobante_compra "
        conPostgreSQL.consultas(query)
        getImporteTotalComprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the IVA of every active document whose type is marked for the IVA book and whose
    ''' accounting date falls in the range, using the same per-item IVA expression as
    ''' getImporteTotalComprobante; there is no GROUP BY, so all matching items across all documents
    ''' are added into one figure.
    ''' </summary>
    Public Function getImporteTotaLIVA(ByVal fechaDesde As String, ByVal fechaHasta As String) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query & "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & " AS ""Total"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Comprobantes_Compras AS cc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        ' Only document types flagged se_incluye_en_libro_iva take part, so types excluded from
        ' the IVA book never add to this total even when active and in range.
        query = query & "AND tcc.se_incluye_en_libro_iva = True "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        ' CDate parses the incoming text with the current culture, and Format rewrites it as
        ' yyyy-MM-dd; the two times stretch the range to whole days, so both end days are fully
        ' included by the inclusive BETWEEN below.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
        ' The range applies to the accounting date, not the document date, so a document issued in
        ' one period and booked in the next counts in the period it was booked.
        query = query & "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        conPostgreSQL.consultas(query)
        ' With no matching items SUM gives NULL in the single result row, and that value is passed
        ' through obtenerNumeroNoNulo before being returned.
        getImporteTotaLIVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the total (net with discounts, plus IVA, plus internal taxes) of active
    ''' current-account documents of one supplier, or of all suppliers when idProveedor is 0,
    ''' limited to credit notes or to non-credit-notes by esNC, and optionally up to a date on a
    ''' chosen date column. Special-regime amounts are not part of this total.
    ''' </summary>
    Public Function traerImporteComprobantes_Compras_x_Proveedor_HastaFecha(ByVal idProveedor As Long, ByVal esNC As Boolean, ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "", Optional ByVal strNoIncluirNCEnImporteFinal As String = "", Optional ByVal strFechaTipo As String = "COMPROBANTE") As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query & "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query & " AS ""Total"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        ' Only documents flagged genera_cta_cte are added, so documents that do not create a
        ' current-account movement never reach this balance.
        query = query & "AND cc.genera_cta_cte = True "
        ' 0 is the "all suppliers" value; any other id adds an equality filter on the supplier.
        If idProveedor <> 0 Then
            query = query & "AND cc.fk_id_proveedor = " & idProveedor & " "
        End If
        ' The Boolean is turned into the text "True" or "False" and lowercased, so the condition
        ' compares es_nc with the quoted literal 'true' or 'false'.
        query = query & "AND tcc.es_nc = '" & LCase(esNC) & "' "
        ' Unless the argument is exactly the text "True", credit notes already used in a payment
        ' (present in Notas_Creditos_Compras_en_pagos) are excluded; any other text, including
        ' "true" in lowercase, keeps the exclusion on.
        If strNoIncluirNCEnImporteFinal <> "True" Then
            query = query & "AND cc.id_comprobante_compra NOT IN "
            query = query & "(SELECT nccp.fk_id_comprobante_compra "
            query = query & "FROM Notas_Creditos_Compras_en_pagos AS nccp) "
        End If
        ' esCtaCte must be empty or text CBool accepts, such as "True" or "False"; anything else
        ' raises InvalidCastException before the query runs. Concatenating the Boolean writes True
        ' or False, which PostgreSQL reads as a boolean literal.
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If fechaHasta <> "" Then
            ' The cutoff is the end of the given day, so documents from any time on that day are
            ' included by the <= comparisons below.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' strFechaTipo picks the date column compared with the cutoff; a value other than the
            ' three listed adds no date condition, so the total then covers all dates.
            Select Case strFechaTipo
                Case "VENCIMIENTO"
                    query = query & "AND (cc.fec_venc_comprobante_compra <= '" & fechaHasta & "') "
                Case "CONTABILIZACION"
                    query = query & "AND (cc.fec_contab_comprobante_compra <= '" & fechaHasta & "') "
                Case "COMPROBANTE"
                    query = query & "AND (cc.fec_comprobante_compra <= '" & fechaHasta & "') "
            End Select
        End If
        conPostgreSQL.consultas(query)
        ' An empty result returns 0 directly; otherwise the aggregate row's "Total" (NULL when
        ' nothing matched) goes through obtenerNumeroNoNulo.
        If conPostgreSQL.estaVacio = False Then
            traerImporteComprobantes_Compras_x_Proveedor_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            traerImporteComprobantes_Compras_x_Proveedor_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the quantity of one product bought up to a date, optionally in one warehouse,
    ''' counting only active documents whose own stock flag and whose type's stock flag are both
    ''' true; items are tied to the product through productos_x_items_comprobantes_compras.
    ''' </summary>
    Public Function traerCantidad_Comprada_HastaFecha(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "SUM(icc.can_item_comprobante_compra) "
        query = query & "AS Cantidad "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "productos_x_items_comprobantes_compras AS picc, "
        query = query & "comprobantes_compras AS cc, "
        query = query & "tipos_comprobantes_compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND picc.fk_id_producto = " & idProducto & " "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        ' Both stock flags must be true: a document type that moves stock still does not count
        ' when the individual document has its stock flag off, and the reverse.
        query = query & "AND cc.stock = True "
        query = query & "AND tcc.stock = True "
        ' idDeposito 0 means every warehouse; otherwise only documents recorded against that
        ' warehouse are counted.
        If idDeposito <> 0 Then
            query = query & "AND cc.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If fechaHasta <> "" Then
            ' Here the cutoff is the start of the given day, so with <= only documents stamped at
            ' exactly midnight on that day are included; documents later that same day are left
            ' out.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (cc.fec_comprobante_compra <= '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio = False Then
            traerCantidad_Comprada_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Cantidad"))
        Else
            traerCantidad_Comprada_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Lists, one row per item, the active stock-moving purchases of one product after a start
    ''' date, with document label, supplier and quantity, oldest first; the same stock flags and
    ''' warehouse rule as traerCantidad_Comprada_HastaFecha apply.
    ''' </summary>
    Public Function getComprobantesCompras_idProducto_DesdeFecha_DataSet(ByVal esCtaCte As String, ByVal idProducto As Long, ByVal idDeposito As Long, ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cc.id_comprobante_compra AS ""ID"", "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"", "
        query = query & "tcc.des_tipo_comprobante_compra || ' ' || "
        ' Pads the branch number to 4 digits and the document number to 8 with repeat('0', ...).
        ' Example: branch 3 and number 125 give "0003-00000125" after the type description and a
        ' space. When a number already has more digits, repeat gets a count below 1 and returns an
        ' empty string, so the number is shown unpadded.
        query = query & "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query = query & "|| '-' ||"
        query = query & "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra) "
        query = query & " AS ""Comprobante"", "
        query = query & "p.raz_soc_proveedor AS ""Proveedor"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "productos_x_items_comprobantes_compras AS picc, "
        query = query & "proveedores AS p, "
        query = query & "comprobantes_compras AS cc, "
        query = query & "tipos_comprobantes_compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_proveedor = p.id_proveedor "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        query = query & "AND picc.fk_id_producto = " & idProducto & " "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        query = query & "AND cc.stock = True "
        query = query & "AND tcc.stock = True "
        If idDeposito <> 0 Then
            query = query & "AND cc.fk_id_producto_deposito = " & idDeposito & " "
        End If
        ' The start is strict: fec_comprobante_compra must be later than midnight of that day, so
        ' a document stamped exactly at 00:00:00 on the start day is excluded while later ones on
        ' that day are kept. An empty fechaDesde lists all dates.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (cc.fec_comprobante_compra > '" & fechaDesde & "') "
        End If
        ' Ascending by document date, which lets a caller accumulate quantities in time order.
        query = query & "ORDER BY cc.fec_comprobante_compra "
        getComprobantesCompras_idProducto_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' These getters read the named column from the row conPostgreSQL currently points at, so they
    ''' only give values after a query whose result contains a column of exactly that name; the
    ''' aliased DataSet queries above use other column names.
    ''' </summary>
    Public Function getid_item_comprobante_compra() As Long
        getid_item_comprobante_compra = conPostgreSQL.getCampo("id_item_comprobante_compra")
    End Function
    ''' <summary>
    ''' Quantity of the current row, converted implicitly to Double from whatever getCampo returns
    ''' for that column.
    ''' </summary>
    Public Function getcan_item_comprobante_compra() As Double
        getcan_item_comprobante_compra = conPostgreSQL.getCampo("can_item_comprobante_compra")
    End Function
    Public Function getimp_neto_item_comprobante_compra() As Double
        getimp_neto_item_comprobante_compra = conPostgreSQL.getCampo("imp_neto_item_comprobante_compra")
    End Function
    Public Function getporc_iva_item_comprobante_compra() As Double
        getporc_iva_item_comprobante_compra = conPostgreSQL.getCampo("porc_iva_item_comprobante_compra")
    End Function
    Public Function getimp_int_item_comprobante_compra() As Double
        getimp_int_item_comprobante_compra = conPostgreSQL.getCampo("imp_int_item_comprobante_compra")
    End Function
    Public Function getporc_desc_item_comprobante_compra() As Double
        getporc_desc_item_comprobante_compra = conPostgreSQL.getCampo("porc_desc_item_comprobante_compra")
    End Function
    ''' <summary>
    ''' Moves the shared conPostgreSQL cursor to the next row and returns its result, so it works on
    ''' whatever result the last method in this instance left behind.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function
    ''' <summary>
    ''' Reports whether the last result held by conPostgreSQL has no rows.
    ''' </summary>
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function
    ''' <summary>
    ''' Moves the cursor back to the first row of the last result, for a second pass over the same
    ''' rows without running the query again.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Row count of the last result held by conPostgreSQL, converted to Long.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
    ''' <summary>
    ''' Returns the absolute value of one supplier's total (net with discounts, plus IVA, plus
    ''' internal taxes) for active documents that are credit notes or not, per esNC, optionally up
    ''' to a date; credit notes already applied in payments are always excluded here, unlike
    ''' traerImporteComprobantes_Compras_x_Proveedor_HastaFecha, where that is optional.
    ''' </summary>
    Public Function traerSaldoImporteComprobantes_Compras_x_Proveedor_HastaFecha(ByVal idProveedor As Long, ByVal esNC As Boolean, ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        ' ABS makes the result non-negative whatever the sign of the stored amounts, and Coalesce
        ' returns 0 instead of NULL when no item matches; the figure is the sum of the three SUM
        ' terms before ABS is applied to it.
        query = query & "Coalesce( "
        query = query & "ABS( "
        query = query & "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query & "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query & ") "
        query = query & ",0) "
        query = query & " AS ""Importe"" "
        query = query & "FROM Items_Comprobantes_Compras AS icc, "
        query = query & "comprobantes_compras AS cc, "
        query = query & "tipos_comprobantes_compras AS tcc "
        query = query & "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        ' There is no "all suppliers" case here: idProveedor is always written into the condition,
        ' so 0 only matches a supplier whose id is 0.
        query = query & "AND cc.fk_id_proveedor = " & idProveedor & " "
        query = query & "AND tcc.es_nc = '" & LCase(esNC) & "' "
        ' Any document that appears in Notas_Creditos_Compras_en_Pagos is left out of the total on
        ' every call.
        query = query & "AND cc.id_comprobante_compra NOT IN "
        query = query & "(SELECT nccp.fk_id_comprobante_compra "
        query = query & "FROM Notas_Creditos_Compras_en_Pagos AS nccp) "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If fechaHasta <> "" Then
            ' The cutoff is the start of the given day, so with <= documents later on that day are
            ' not counted.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (cc.fec_comprobante_compra <= '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(query)
        ' An empty result returns 0; otherwise "Importe" is read and passed through
        ' obtenerNumeroNoNulo.
        If conPostgreSQL.estaVacio = False Then
            traerSaldoImporteComprobantes_Compras_x_Proveedor_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerSaldoImporteComprobantes_Compras_x_Proveedor_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Item-level report of product purchases with document, supplier, product, per-unit net and
    ''' IVA, brand, category and user, filterable by current account, category, brand, document type
    ''' (included or excluded), product text, supplier text, document number and date range; it does
    ''' not filter by state. FiltroNroComprobanteVenta filters the purchase document number despite
    ''' its name.
    ''' </summary>
    Public Function getItems_En_Comprobantes_Compras_DataSet(ByVal esCtaCte As String, _
                                                        Optional ByVal fechaDesde As String = "", _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal FiltroNroComprobanteVenta As String = "", _
                                                        Optional ByVal FiltroProveedor As String = "", _
                                                        Optional ByVal idTipoComprobante As Long = 0, _
                                                        Optional ByVal strComprobanteSINO As String = "", _
                                                        Optional ByVal idRubro As Long = 0, _
                                                        Optional ByVal idMarca As Long = 0, _
                                                        Optional ByVal FiltroProducto As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cc.id_comprobante_compra AS ""ID"", "
        query = query & "icc.id_item_comprobante_compra AS ""IDItem"", "
        query = query & "p.id_producto AS ""IDProducto"", "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"", "
        query = query & "tcc.des_tipo_comprobante_compra "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
        query = query & "pro.raz_soc_proveedor AS ""Proveedor"", "
        query = query & "p.cod_producto || ' ' || p.des_producto AS ""Producto"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"", "
        ' "Unitario" and "Total" are the constant 0.0 in every row; no amount from the database
        ' goes into them here.
        query = query & "0.0 AS ""Unitario"" , "
        ' "Neto" is per unit, not multiplied by quantity: net plus item percentage of it, then
        ' plus document percentage of that. Example: net 100, item -10, document 5 give 100-10 =
        ' 90, then 90+4.5 = 94.5.
        query = query & " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100)) "
        query = query & "As ""Neto"","
        ' "I.V.A." is also per unit: the same adjusted unit net times the item IVA percentage over
        ' 100; with the 94.5 example and 21 percent it is 19.845.
        query = query & "(icc.porc_iva_item_comprobante_compra * "
        query = query & " (((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & "/ 100)  as ""I.V.A."", "
        query = query & "0.0 AS ""Total"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        query = query & "tcc.es_ctacte AS ""EsCTACTE"", "
        query = query & "cc.obs_comprobante_compra AS ""Obs."", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Operarios AS o, "
        query = query & "Productos_x_Items_Comprobantes_Compras AS pxicc, "
        query = query & "Productos AS p, "
        query = query & "Productos_Rubros AS pr, "
        query = query & "Productos_Marcas AS pm, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Proveedores AS pro,"
        ' Condiciones_Compra is joined but none of its columns are selected, so its only effect is
        ' that documents whose purchase condition id has no matching row are left out.
        query = query & "Condiciones_Compra AS coc, "
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_operario = o.id_operario "
        query = query & "AND cc.fk_id_proveedor = pro.id_proveedor "
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
        query = query & "AND pxicc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query = query & "AND pxicc.fk_id_producto = p.id_producto "
        ' Products must have both a brand and a category that exist, because both joins are inner;
        ' a product missing either never appears in this report.
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' 0 for idRubro or idMarca means no category or brand filter.
        If idRubro <> 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idTipoComprobante <> 0 Then
            ' The document-type filter only applies when an id is given: "SI" keeps only that
            ' type, "NO" keeps every type except it, and any other text adds nothing.
            Select Case strComprobanteSINO
                Case "SI"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra = " & idTipoComprobante & " "
                Case "NO"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra <> " & idTipoComprobante & " "
            End Select
        End If
        If FiltroProducto <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, and the % on
            ' both sides turns ILIKE into a case-insensitive "contains" search on description or
            ' code.
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query = query & "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If
        If FiltroProveedor <> "" Then
            ' Matches the supplier text against either the legal name or the trade name,
            ' case-insensitively, with the same quote doubling.
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query = query & "AND ((pro.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            query = query & "OR (pro.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        If FiltroNroComprobanteVenta <> "" Then
            ' The document number filter is written into the SQL unquoted, so it is only added
            ' when esNumero accepts the text; a non-numeric entry is ignored and does not narrow
            ' the list.
            If util.esNumero(FiltroNroComprobanteVenta) = True Then
                query = query & "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteVenta & ") "
            End If
        End If
        ' The date range is applied only when both ends are given; with one end empty all dates
        ' are listed. Both ends are stretched to whole days as in getImporteTotaLIVA.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Ordered by document date only, so items of the same date come in no fixed order.
        query = query & "ORDER BY cc.fec_comprobante_compra"
        getItems_En_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the ten most recent purchase items of one product, newest first, with per-unit net
    ''' and per-unit total; it has no state filter, so inactive documents can be among the ten.
    ''' </summary>
    Public Function getItems_En_Comprobantes_Compras_Top10_x_Producto_DataSet(ByVal esCtaCte As String, ByVal IDProducto As Long) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cc.id_comprobante_compra AS ""ID"", "
        query = query & "icc.id_item_comprobante_compra AS ""IDItem"", "
        query = query & "p.id_producto AS ""IDProducto"", "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"", "
        query = query & "tcc.des_tipo_comprobante_compra "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
        query = query & "pro.raz_soc_proveedor AS ""Proveedor"", "
        query = query & "p.cod_producto || ' ' || p.des_producto AS ""Producto"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"", "
        ' "Unitario Neto" uses the same per-unit adjusted net as the report above, for example
        ' 94.5 for net 100, item -10 and document 5.
        query = query & " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100)) "
        query = query & "As ""Unitario Neto"","
        ' "Unitario Total" is the unit net plus its IVA plus the per-unit internal tax. Example:
        ' 94.5 net, 21 percent IVA 19.845 and internal tax 3 give 117.345.
        query = query & "(((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "+ "
        query = query & "(icc.porc_iva_item_comprobante_compra * "
        query = query & "(((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) ) "
        query = query & "/ 100) "
        query = query & "+ "
        query = query & "((icc.imp_int_item_comprobante_compra)) "
        query = query & " AS ""Unitario Total"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        query = query & "tcc.es_ctacte AS ""EsCTACTE"", "
        query = query & "cc.obs_comprobante_compra AS ""Obs."", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Operarios AS o, "
        query = query & "Productos_x_Items_Comprobantes_Compras AS pxicc, "
        query = query & "Productos AS p, "
        query = query & "Productos_Rubros AS pr, "
        query = query & "Productos_Marcas AS pm, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Proveedores AS pro,"
        query = query & "Condiciones_Compra AS coc, "
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_operario = o.id_operario "
        query = query & "AND cc.fk_id_proveedor = pro.id_proveedor "
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
        query = query & "AND pxicc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query = query & "AND pxicc.fk_id_producto = p.id_producto "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        query = query & "AND pxicc.fk_id_producto = " & IDProducto & " "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' Newest document date first, and LIMIT keeps the first ten item rows after sorting, so
        ' several items from one document can fill several of the ten places.
        query = query & "ORDER BY cc.fec_comprobante_compra DESC "
        query = query & "LIMIT 10 "
        getItems_En_Comprobantes_Compras_Top10_x_Producto_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Ranks suppliers by purchased amount between two months, returning at most limite suppliers
    ''' with id, a label and the net amount with discounts (no IVA or internal taxes), optionally
    ''' restricted to items of one brand or category; only active documents count.
    ''' </summary>
    Public Function getTopComprasProveedores_Dataset(ByVal esCtaCte As String, _
                                            ByVal desdeFecha As Date, _
                                            ByVal hastaFecha As Date, _
                                            ByVal limite As Integer, _
                                            Optional ByVal IDMarca As Long = 0, _
                                            Optional ByVal idRubro As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "pro.id_proveedor AS ""ID"", "
        ' The label joins legal name, CUIT and province with " - "; if any of the three is NULL
        ' the whole label becomes NULL.
        query = query & "pro.raz_soc_proveedor "
        query = query & "|| ' - ' || "
        query = query & "pro.cuit_proveedor "
        query = query & "|| ' - ' || "
        query = query & "pro.prov_proveedor as ""Proveedor"", "
        ' "Importe" is the discounted net summed over the supplier's items; IVA, internal taxes
        ' and special regimes are not part of it.
        query = query & "SUM((((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) )) "
        query = query & "AS ""Importe"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        ' Product tables are only added when a brand or category filter is requested; the matching
        ' join conditions below are under the same test, and the brand and category conditions
        ' reference p, so these three blocks must stay in step.
        If IDMarca <> 0 Or idRubro <> 0 Then
            query = query & "productos_x_items_comprobantes_compras AS picc, "
            query = query & "productos AS p, "
        End If
        query = query & "Proveedores AS pro,"
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_proveedor = pro.id_proveedor "
        ' Without these conditions the two product tables would be joined to every item as a cross
        ' product, multiplying the amounts.
        If IDMarca <> 0 Or idRubro <> 0 Then
            query = query & "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
            query = query & "AND picc.fk_id_producto = p.id_producto  "
        End If
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If IDMarca <> 0 Then
            query = query & "AND p.fk_id_producto_marca = " & IDMarca & " "
        End If
        If idRubro <> 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        ' The range works on whole months and ignores the day. Lower bound: a row passes if its
        ' year is later than the start year, or its month is at least the start month and its year
        ' at least the start year. Example with start month 3 of year Y: month 1 of Y+1 passes by
        ' the first branch; month 2 of Y fails both.
        query = query & "AND ((date_part('year', cc.fec_comprobante_compra) > " & desdeFecha.Year & ") "
        query = query & "OR (date_part('month', cc.fec_comprobante_compra) >= " & desdeFecha.Month & " "
        query = query & "AND date_part('year', cc.fec_comprobante_compra) >= " & desdeFecha.Year & ")) "
        ' Upper bound mirrors the lower one: an earlier year always passes, otherwise month and
        ' year must both be at or below the end month and year, so the whole end month is
        ' included.
        query = query & "AND ((date_part('year', cc.fec_comprobante_compra) < " & hastaFecha.Year & ") "
        query = query & "OR (date_part('month', cc.fec_comprobante_compra) <= " & hastaFecha.Month & " "
        query = query & "AND date_part('year', cc.fec_comprobante_compra) <= " & hastaFecha.Year & ")) "
        ' Grouping by the id and the same label expression used in the SELECT keeps one row per
        ' supplier; the label must be repeated identically or PostgreSQL rejects the SELECT list.
        query = query & "GROUP BY "
        query = query & "pro.id_proveedor, "
        query = query & "pro.raz_soc_proveedor "
        query = query & "|| ' - ' || "
        query = query & "pro.cuit_proveedor "
        query = query & "|| ' - ' || "
        query = query & "pro.prov_proveedor "
        query = query & "ORDER BY "
        ' The sort key is the summed net plus the special-regime amounts of the supplier's
        ' documents in the group, so suppliers with regimes can rank higher than their returned
        ' "Importe" alone shows.
        query = query & "SUM((((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100) )) "
        query = query & "+ "
        query = query & "Coalesce( "
        query = query & "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query & "FROM regimenes_especiales_x_comprobantes_compras AS recc "
        ' array_agg collects the document ids of the group (one entry per item row), and ANY tests
        ' membership, so each regime row of those documents is summed once however many items its
        ' document has.
        query = query & "WHERE recc.fk_id_comprobante_compra = ANY (array_agg(cc.id_comprobante_compra))) "
        query = query & ", 0 ) "
        query = query & " DESC "
        ' limite is written as an integer, so the list holds at most that many suppliers, highest
        ' first.
        query = query & "LIMIT " & limite & " "
        getTopComprasProveedores_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns one row per month for one supplier between two months, with a display label, a
    ''' year/month sort key, and either the discounted net amount or the quantity; brand, category
    ''' and current-account filters behave as in getTopComprasProveedores_Dataset.
    ''' </summary>
    Public Function getEvolucionCompras_x_Proveedor_Dataset(ByVal esCtaCte As String, _
                                            ByVal desdeFecha As Date, _
                                            ByVal hastaFecha As Date, _
                                            ByVal idProveedor As Long, _
                                            ByVal idMarca As Long, _
                                            ByVal idRubro As Long, _
                                            ByVal porImporte As Boolean) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        ' to_char with 'MON' yields uppercase English month abbreviations; the four nested replace
        ' calls change the ones that differ in Spanish (JAN, APR, AUG, DEC), while the other eight
        ' are the same in both. Example: an August date in a year ending in 24 gives "AGO/24".
        query = query & "replace("
        query = query & "replace("
        query = query & "replace("
        query = query & "replace("
        query = query & "to_char(cc.fec_comprobante_compra, 'MON') "
        query = query & ",'JAN','ENE')"
        query = query & ",'APR','ABR')"
        query = query & ",'AUG','AGO')"
        query = query & ",'DEC','DIC')"
        query = query & "|| '/' || "
        query = query & "to_char(cc.fec_comprobante_compra, 'yy') "
        query = query & " as ""Meses"", "
        ' numeromesano is "yy/MM", e.g. "24/08"; with two-digit year and month this text sorts in
        ' time order for years inside one century.
        query = query & "to_char(cc.fec_comprobante_compra, 'yy') "
        query = query & "|| '/' || "
        query = query & "to_char(cc.fec_comprobante_compra,'MM') "
        query = query & "as numeromesano, "
        ' porImporte chooses the measure and also the column name: "Importe" when true, "Cantidad"
        ' when false, so a caller must read the column that matches the flag it passed.
        If porImporte = True Then
            query = query & "SUM((((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query & "+ "
            query = query & "(cc.porc_desc_comprobante_compra * "
            query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query & "/ 100) )) "
            query = query & "AS ""Importe"" "
        Else
            query = query & "SUM(icc.can_item_comprobante_compra) "
            query = query & "AS ""Cantidad"" "
        End If
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        ' The product tables and their conditions are again added only when a brand or category
        ' filter is given, with the same three linked blocks as in the ranking query.
        If idMarca <> 0 Or idRubro <> 0 Then
            query = query & "productos_x_items_comprobantes_compras AS picc, "
            query = query & "productos AS p, "
        End If
        query = query & "Proveedores AS pro,"
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_proveedor = pro.id_proveedor "
        If idMarca <> 0 Or idRubro <> 0 Then
            query = query & "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
            query = query & "AND picc.fk_id_producto = p.id_producto  "
        End If
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idMarca <> 0 Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idRubro <> 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        query = query & "AND ((date_part('year', cc.fec_comprobante_compra) > " & desdeFecha.Year & ") "
        query = query & "OR (date_part('month', cc.fec_comprobante_compra) >= " & desdeFecha.Month & " "
        query = query & "AND date_part('year', cc.fec_comprobante_compra) >= " & desdeFecha.Year & ")) "
        query = query & "AND ((date_part('year', cc.fec_comprobante_compra) < " & hastaFecha.Year & ") "
        query = query & "OR (date_part('month', cc.fec_comprobante_compra) <= " & hastaFecha.Month & " "
        query = query & "AND date_part('year', cc.fec_comprobante_compra) <= " & hastaFecha.Year & ")) "
        ' The supplier filter is always applied; there is no value that returns all suppliers.
        query = query & "AND pro.id_proveedor = " & idProveedor & " "
        ' The label and the sort key are grouped by their full expressions, which must match the
        ' SELECT text exactly for PostgreSQL to accept them.
        query = query & "GROUP BY "
        query = query & "replace("
        query = query & "replace("
        query = query & "replace("
        query = query & "replace("
        query = query & "to_char(cc.fec_comprobante_compra, 'MON') "
        query = query & ",'JAN','ENE')"
        query = query & ",'APR','ABR')"
        query = query & ",'AUG','AGO')"
        query = query & ",'DEC','DIC')"
        query = query & "|| '/' || "
        query = query & "to_char(cc.fec_comprobante_compra, 'yy') "
        query = query & ", "
        query = query & "to_char(cc.fec_comprobante_compra, 'yy') "
        query = query & "|| '/' || "
        query = query & "to_char(cc.fec_comprobante_compra,'MM') "
        ' Sorting by the "yy/MM" key rather than by the label keeps the months in time order
        ' instead of alphabetical order of the Spanish abbreviations.
        query = query & "ORDER BY "
        query = query & "to_char(cc.fec_comprobante_compra, 'yy') "
        query = query & "|| '/' || "
        query = query & "to_char(cc.fec_comprobante_compra,'MM') "
        getEvolucionCompras_x_Proveedor_Dataset = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Returns the single total of the same selection as getEvolucionCompras_x_Proveedor_Dataset
    ''' (same supplier, month range and filters), summed over all months, so it matches the sum of
    ''' that DataSet's measure column for the same arguments.
    ''' </summary>
    Public Function getTotalEvolucionCompras_x_Proveedor(ByVal esCtaCte As String, _
                                                         ByVal desdeFecha As Date, _
                                                         ByVal hastaFecha As Date, _
                                                         ByVal idProveedor As Long, _
                                                         ByVal idMarca As Long, _
                                                         ByVal idRubro As Long, _
                                                         ByVal porImporte As Boolean) As Double
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        If porImporte = True Then
            query = query & "SUM((((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query & "+ "
            query = query & "(cc.porc_desc_comprobante_compra * "
            query = query & "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query & "/ 100) )) "
        Else
            query = query & "SUM(icc.can_item_comprobante_compra) "
        End If
        ' The column is named "Total" whichever measure porImporte chose, so reading it needs no
        ' branch.
        query = query & "AS ""Total"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        If idMarca <> 0 Or idRubro <> 0 Then
            query = query & "productos_x_items_comprobantes_compras AS picc, "
            query = query & "productos AS p, "
        End If
        query = query & "Proveedores AS pro,"
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_proveedor = pro.id_proveedor "
        If idMarca <> 0 Or idRubro <> 0 Then
            query = query & "AND picc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
            query = query & "AND picc.fk_id_producto = p.id_producto  "
        End If
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.estado_comprobante_compra = 'activo' "
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idMarca <> 0 Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idRubro <> 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        query = query & "AND ((date_part('year', cc.fec_comprobante_compra) > " & desdeFecha.Year & ") "
        query = query & "OR (date_part('month', cc.fec_comprobante_compra) >= " & desdeFecha.Month & " "
        query = query & "AND date_part('year', cc.fec_comprobante_compra) >= " & desdeFecha.Year & ")) "
        query = query & "AND ((date_part('year', cc.fec_comprobante_compra) < " & hastaFecha.Year & ") "
        query = query & "OR (date_part('month', cc.fec_comprobante_compra) <= " & hastaFecha.Month & " "
        query = query & "AND date_part('year', cc.fec_comprobante_compra) <= " & hastaFecha.Year & ")) "
        query = query & "AND pro.id_proveedor = " & idProveedor & " "
        conPostgreSQL.consultas(query)
        ' An empty result returns 0; otherwise the aggregate, which is NULL when no item matched,
        ' goes through obtenerNumeroNoNulo.
        If conPostgreSQL.estaVacio = False Then
            getTotalEvolucionCompras_x_Proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            getTotalEvolucionCompras_x_Proveedor = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Item-level report of purchases of concepts (non-product items), with supplier, its IVA
    ''' situation and province, per-unit net and IVA, line net total and non-taxed amount,
    ''' filterable by IVA rate, IVA situation, current account, document type, concept text,
    ''' supplier text, document number, branch number and a date range on a chosen date column; it
    ''' has no state filter.
    ''' </summary>
    Public Function getItems_En_Comprobantes_Compras_Conceptos_DataSet(ByVal esCtaCte As String, _
                                                        Optional ByVal fechaDesde As String = "", _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal strTiposFechas As String = "", _
                                                        Optional ByVal FiltroNroComprobanteCompra As String = "", _
                                                        Optional ByVal FiltroProveedor As String = "", _
                                                        Optional ByVal idTipoComprobante As Long = 0, _
                                                        Optional ByVal strComprobanteSINO As String = "", _
                                                        Optional ByVal FiltroConcepto As String = "", _
                                                        Optional ByVal dblAlicuotaIVA As Double = -1, _
                                                        Optional ByVal nroSuc As Long = 0, _
                                                        Optional ByVal idSitIVA As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cc.id_comprobante_compra AS ""ID"", "
        query = query & "icc.id_item_comprobante_compra AS ""IDItem"", "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"", "
        query = query & "tcc.des_tipo_comprobante_compra "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
        query = query & "pro.raz_soc_Proveedor AS ""Proveedor"", "
        query = query & "ti.des_tipo_iva AS ""Sit. IVA"", "
        query = query & "pro.prov_Proveedor AS ""Provincia"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"", "
        query = query & "con.des_concepto_compra AS ""Concepto"", "
        query = query & " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100)) "
        query = query & "As ""Neto"","
        ' "% IVA" is the stored rate of the item, shown beside the computed per-unit IVA amount
        ' that follows.
        query = query & "icc.porc_iva_item_comprobante_compra AS ""% IVA"", "
        query = query & "(icc.porc_iva_item_comprobante_compra * "
        query = query & " (((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & "/ 100)  as ""I.V.A."", "
        ' "Total Neto" is quantity times the per-unit adjusted net. Example: quantity 2 with net
        ' 100, item -10 and document 5 gives 2 * 94.5 = 189, the same figure the first term of
        ' getImporteTotalComprobante gives for that item.
        query = query & "icc.can_item_comprobante_compra * "
        query = query & "( ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & " AS ""Total Neto"", "
        ' "No Gravado" here is quantity times the per-unit internal tax, e.g. 2 * 3 = 6; it is not
        ' adjusted by either percentage.
        query = query & "(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra) as ""No Gravado"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Operarios AS o, "
        query = query & "conceptos_x_items_comprobantes_compras AS cxicc, "
        query = query & "conceptos_compras AS con, "
        query = query & "tipos_iva AS ti, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Proveedores AS pro,"
        query = query & "Condiciones_Compra AS coc, "
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_operario = o.id_operario "
        query = query & "AND cc.fk_id_Proveedor = pro.id_Proveedor "
        ' The IVA situation comes from the supplier's record, so it reflects the supplier's
        ' current type, and suppliers without a matching type are left out.
        query = query & "AND pro.fk_id_tipo_iva = ti.id_tipo_iva "
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
        ' Only items linked to a concept through conceptos_x_items_comprobantes_compras appear;
        ' product items are not in this report.
        query = query & "AND cxicc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query = query & "AND cxicc.fk_id_concepto_compra = con.id_concepto_compra "
        ' -1 means any IVA rate. The Double is turned into text with the invariant culture, so a
        ' rate like 10.5 is written with "." as decimal separator.
        If dblAlicuotaIVA <> -1 Then
            query = query & "AND icc.porc_iva_item_comprobante_compra = " & dblAlicuotaIVA.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If
        ' 0 means any IVA situation; otherwise only suppliers of that type are listed.
        If idSitIVA <> 0 Then
            query = query & "AND ti.id_tipo_iva = " & idSitIVA & " "
        End If
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idTipoComprobante <> 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra = " & idTipoComprobante & " "
                Case "NO"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra <> " & idTipoComprobante & " "
            End Select
        End If
        ' The concept text is matched case-insensitively anywhere in the description, with single
        ' quotes doubled.
        If FiltroConcepto <> "" Then
            FiltroConcepto = "%" & Replace(FiltroConcepto, "'", "''") & "%"
            query = query & "AND (con.des_concepto_compra ILIKE '" & FiltroConcepto & "') "
        End If
        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query = query & "AND ((pro.raz_soc_Proveedor ILIKE '" & FiltroProveedor & "') "
            query = query & "OR (pro.nom_fan_Proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        If FiltroNroComprobanteCompra <> "" Then
            If util.esNumero(FiltroNroComprobanteCompra) = True Then
                query = query & "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteCompra & ") "
            End If
        End If
        ' 0 means any branch; otherwise only documents with that branch (point of sale) number.
        If nroSuc <> 0 Then
            query = query & "AND cc.nro_suc_comprobante_compra = " & nroSuc & " "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' Both dates are needed; strTiposFechas then picks the document, accounting or due
            ' date column, and any other value adds no date condition even though both dates were
            ' converted.
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query = query & "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "CONTABILIZACION"
                    query = query & "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VENCIMIENTO"
                    query = query & "AND (cc.fec_venc_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If
        query = query & "ORDER BY cc.fec_comprobante_compra"
        getItems_En_Comprobantes_Compras_Conceptos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Item-level report of product purchases with the same columns as the concepts report plus
    ''' product, category, brand and warehouse, and the same filters plus category, brand and
    ''' product text; it has no state filter.
    ''' </summary>
    Public Function getItems_En_Comprobantes_Compras_Productos_DataSet(ByVal esCtaCte As String, _
                                                        Optional ByVal fechaDesde As String = "", _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal strTiposFechas As String = "", _
                                                        Optional ByVal FiltroNroComprobanteCompra As String = "", _
                                                        Optional ByVal FiltroProveedor As String = "", _
                                                        Optional ByVal idTipoComprobante As Long = 0, _
                                                        Optional ByVal strComprobanteSINO As String = "", _
                                                        Optional ByVal idRubro As Long = 0, _
                                                        Optional ByVal idMarca As Long = 0, _
                                                        Optional ByVal FiltroProducto As String = "", _
                                                        Optional ByVal dblAlicuotaIVA As Double = -1, _
                                                        Optional ByVal nroSuc As Long = 0, _
                                                        Optional ByVal idSitIVA As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cc.id_comprobante_compra AS ""ID"", "
        query = query & "icc.id_item_comprobante_compra AS ""IDItem"", "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"", "
        query = query & "tcc.des_tipo_comprobante_compra "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
        query = query & "pro.raz_soc_Proveedor AS ""Proveedor"", "
        query = query & "ti.des_tipo_iva AS ""Sit. IVA"", "
        query = query & "pro.prov_Proveedor AS ""Provincia"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"", "
        query = query & "p.cod_producto "
        query = query & "|| ' ' || "
        query = query & "p.des_producto AS ""Producto"", "
        query = query & " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100)) "
        query = query & "As ""Neto"","
        query = query & "icc.porc_iva_item_comprobante_compra AS ""% IVA"", "
        query = query & "(icc.porc_iva_item_comprobante_compra * "
        query = query & " (((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & "/ 100)  as ""I.V.A."", "
        query = query & "icc.can_item_comprobante_compra * "
        query = query & "( ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & " AS ""Total Neto"", "
        query = query & "(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra) as ""No Gravado"", "
        query = query & "pr.des_producto_rubro AS ""Rubro"", "
        query = query & "pm.des_producto_marca AS ""Marca"", "
        ' The warehouse shown is the one recorded on the document, so all items of a document show
        ' the same warehouse.
        query = query & "pd.des_producto_deposito AS ""Depósito"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Operarios AS o, "
        query = query & "Productos_x_Items_Comprobantes_Compras AS pxicc, "
        query = query & "Productos AS p, "
        query = query & "Productos_Depositos AS pd, "
        query = query & "Productos_Rubros AS pr, "
        query = query & "Productos_Marcas AS pm, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Proveedores AS pro,"
        query = query & "tipos_iva AS ti, "
        query = query & "Condiciones_Compra AS coc, "
        query = query & "Items_Comprobantes_Compras AS icc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_operario = o.id_operario "
        query = query & "AND cc.fk_id_Proveedor = pro.id_Proveedor "
        query = query & "AND pro.fk_id_tipo_iva = ti.id_tipo_iva "
        ' Inner join on the document's warehouse: documents with no matching warehouse row are not
        ' listed.
        query = query & "AND cc.fk_id_producto_deposito = pd.id_producto_deposito "
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
        query = query & "AND pxicc.fk_id_item_comprobante_compra = icc.id_item_comprobante_compra "
        query = query & "AND pxicc.fk_id_producto = p.id_producto "
        query = query & "AND p.fk_id_producto_marca = pm.id_producto_marca "
        query = query & "AND p.fk_id_producto_rubro = pr.id_producto_rubro "
        ' 0 means any IVA situation of the supplier.
        If idSitIVA <> 0 Then
            query = query & "AND ti.id_tipo_iva = " & idSitIVA & " "
        End If
        If dblAlicuotaIVA <> -1 Then
            query = query & "AND icc.porc_iva_item_comprobante_compra = " & dblAlicuotaIVA.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If
        ' 0 means any branch number.
        If nroSuc <> 0 Then
            query = query & "AND cc.nro_suc_comprobante_compra = " & nroSuc & " "
        End If
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idRubro <> 0 Then
            query = query & "AND p.fk_id_producto_rubro = " & idRubro & " "
        End If
        If idMarca <> 0 Then
            query = query & "AND p.fk_id_producto_marca = " & idMarca & " "
        End If
        If idTipoComprobante <> 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra = " & idTipoComprobante & " "
                Case "NO"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra <> " & idTipoComprobante & " "
            End Select
        End If
        ' Product text is matched against description or code, case-insensitively, with single
        ' quotes doubled.
        If FiltroProducto <> "" Then
            FiltroProducto = "%" & Replace(FiltroProducto, "'", "''") & "%"
            query = query & "AND ((p.des_producto ILIKE '" & FiltroProducto & "') "
            query = query & "OR (p.cod_producto ILIKE '" & FiltroProducto & "')) "
        End If
        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query = query & "AND ((pro.raz_soc_Proveedor ILIKE '" & FiltroProveedor & "') "
            query = query & "OR (pro.nom_fan_Proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        ' As in the other reports, a non-numeric document number is ignored rather than applied.
        If FiltroNroComprobanteCompra <> "" Then
            If util.esNumero(FiltroNroComprobanteCompra) = True Then
                query = query & "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteCompra & ") "
            End If
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' An unrecognised strTiposFechas adds no date condition, so all dates are listed even
            ' with both ends given.
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query = query & "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "CONTABILIZACION"
                    query = query & "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VENCIMIENTO"
                    query = query & "AND (cc.fec_venc_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If
        query = query & "ORDER BY cc.fec_comprobante_compra"
        getItems_En_Comprobantes_Compras_Productos_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Item-level accounting report listing each item with its imputation account, accounting plan,
    ''' a "Detalle" text taken from its concept or product, supplier data, per-unit net and IVA,
    ''' line net total and non-taxed amount; filters include accounting plan and imputation account
    ''' ids as well as those of the concepts report, with no state filter.
    ''' </summary>
    Public Function getItems_Comprobantes_Compras_Contable_DataSet(ByVal esCtaCte As String, _
                                                        Optional ByVal fechaDesde As String = "", _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal strTiposFechas As String = "", _
                                                        Optional ByVal FiltroNroComprobanteCompra As String = "", _
                                                        Optional ByVal FiltroProveedor As String = "", _
                                                        Optional ByVal idTipoComprobante As Long = 0, _
                                                        Optional ByVal strComprobanteSINO As String = "", _
                                                        Optional ByVal dblAlicuotaIVA As Double = -1, _
                                                        Optional ByVal nroSuc As Long = 0, _
                                                        Optional ByVal idPlanCuenta As Long = 0, _
                                                        Optional ByVal idCuenta As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query = query & "cc.id_comprobante_compra AS ""ID"", "
        query = query & "icc.id_item_comprobante_compra AS ""IDItem"", "
        query = query & "cc.fec_comprobante_compra AS ""Fecha"", "
        query = query & "tcc.des_tipo_comprobante_compra "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
        query = query & "pro.raz_soc_Proveedor AS ""Proveedor"", "
        query = query & "ciic.des_cuenta_imputacion_item_compra AS ""Imputación"", "
        ' Here the accounting-plan label is description, a space, then code, unlike the " - "
        ' separator used in getItems_Comprobantes_Compras_DataSet.
        query = query & "pc.des_plan_de_cuenta || ' ' || pc.cod_plan_de_cuenta AS ""Cuenta Contable"", "
        query = query & "icc.can_item_comprobante_compra AS ""Cantidad"", "
        ' "Detalle" is a scalar subquery over the UNION of the item's concept description and its
        ' product description; UNION removes duplicates, an item with neither gets NULL, and an
        ' item must yield at most one distinct description, because PostgreSQL rejects a scalar
        ' subquery that returns more than one row.
        query = query & "((SELECT con.des_concepto_compra "
        query = query & "FROM conceptos_x_items_comprobantes_compras cicc, conceptos_compras con "
        query = query & "WHERE icc.id_item_comprobante_compra = cicc.fk_id_item_comprobante_compra "
        query = query & "AND cicc.fk_id_concepto_compra = con.id_concepto_compra) "
        query = query & "UNION "
        query = query & "(SELECT p.des_producto "
        query = query & "FROM productos_x_items_comprobantes_compras picc, productos p "
        query = query & "WHERE icc.id_item_comprobante_compra = picc.fk_id_item_comprobante_compra "
        query = query & "AND picc.fk_id_producto = p.id_producto)) "
        query = query & "AS ""Detalle"", "
        query = query & "ti.des_tipo_iva AS ""Sit. IVA"", "
        query = query & "pro.prov_Proveedor AS ""Provincia"", "
        query = query & " ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100)) "
        query = query & "As ""Neto"","
        query = query & "icc.porc_iva_item_comprobante_compra AS ""% IVA"", "
        query = query & "(icc.porc_iva_item_comprobante_compra * "
        query = query & " (((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & "/ 100)  as ""I.V.A."", "
        query = query & "icc.can_item_comprobante_compra * "
        query = query & "( ((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100) "
        query = query & "+ "
        query = query & "(cc.porc_desc_comprobante_compra * "
        query = query & "((icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query & "/ 100))) "
        query = query & " AS ""Total Neto"", "
        query = query & "(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra) as ""No Gravado"", "
        query = query & "o.des_operario AS ""Usuario"" "
        query = query & "FROM Comprobantes_Compras AS cc, "
        query = query & "Operarios AS o, "
        query = query & "Tipos_Comprobantes_Compras AS tcc, "
        query = query & "Proveedores AS pro,"
        query = query & "tipos_iva AS ti, "
        query = query & "Condiciones_Compra AS coc, "
        query = query & "Items_Comprobantes_Compras AS icc, "
        query = query & "cuentas_imputacion_items_compras AS ciic, "
        query = query & "planes_de_cuentas AS pc "
        query = query & "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
        query = query & "AND cc.fk_id_operario = o.id_operario "
        query = query & "AND cc.fk_id_Proveedor = pro.id_Proveedor "
        query = query & "AND pro.fk_id_tipo_iva = ti.id_tipo_iva "
        query = query & "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query & "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
        ' Both account joins are inner, so items without a matching imputation account or
        ' accounting plan are not in this report.
        query = query & "AND icc.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query = query & "AND icc.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' 0 for idPlanCuenta or idCuenta means no filter on that account.
        If idPlanCuenta <> 0 Then
            query = query & "AND pc.id_plan_de_cuenta = " & idPlanCuenta & " "
        End If
        If idCuenta <> 0 Then
            query = query & "AND ciic.id_cuenta_imputacion_item_compra = " & idCuenta & " "
        End If
        ' The rate is written with the invariant culture, as in the concepts report, so the
        ' decimal separator is always ".".
        If dblAlicuotaIVA <> -1 Then
            query = query & "AND icc.porc_iva_item_comprobante_compra = " & dblAlicuotaIVA.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        End If
        If nroSuc <> 0 Then
            query = query & "AND cc.nro_suc_comprobante_compra = " & nroSuc & " "
        End If
        If esCtaCte <> "" Then
            query = query & "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' "SI" keeps only the chosen document type, "NO" excludes it, and other text adds no type
        ' filter.
        If idTipoComprobante <> 0 Then
            Select Case strComprobanteSINO
                Case "SI"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra = " & idTipoComprobante & " "
                Case "NO"
                    query = query & "AND cc.fk_id_tipo_comprobante_compra <> " & idTipoComprobante & " "
            End Select
        End If
        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            query = query & "AND ((pro.raz_soc_Proveedor ILIKE '" & FiltroProveedor & "') "
            query = query & "OR (pro.nom_fan_Proveedor ILIKE '" & FiltroProveedor & "')) "
        End If
        ' The number filter is added only when esNumero accepts the text, because it goes into the
        ' SQL unquoted.
        If FiltroNroComprobanteCompra <> "" Then
            If util.esNumero(FiltroNroComprobanteCompra) = True Then
                query = query & "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteCompra & ") "
            End If
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' As in the other reports, both dates must be given and strTiposFechas must be one of
            ' the three names for any date condition to apply.
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    query = query & "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "CONTABILIZACION"
                    query = query & "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VENCIMIENTO"
                    query = query & "AND (cc.fec_venc_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If
        ' Ordered by document date only; items sharing a date come in no fixed order.
        query = query & "ORDER BY cc.fec_comprobante_compra"
        getItems_Comprobantes_Compras_Contable_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function
End Class
