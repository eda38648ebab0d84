' Builds and runs PostgreSQL queries over purchase vouchers (Comprobantes_Compras), their items,
' types, suppliers, payments and special-regime charges, for listings, unpaid-balance lists, VAT
' books, CITI and VAT-rate exports, and purchase statistics. Every query method follows the same
' path: it puts a new clsConectarPostgreSQL into the shared conPostgreSQL, opens it, assembles SQL
' text in the query field, runs it and closes the connection. DataSet methods return the result of
' consultas_DataSet. Scalar methods run consultas and read one column of the first row.
' getPuntosDeCompra leaves its rows in conPostgreSQL for the cursor accessors near the end. Net,
' VAT and total columns all come from one per-item net expression that is repeated in every query,
' so a change to how amounts are computed must be made in every copy.
Imports ClasesConexionGestionIntegral
''' <summary>
''' Instances keep no rows of their own: the rows live in conPostgreSQL, and every query method
''' replaces it. Calls therefore have an order. After getPuntosDeCompra, running any other query
''' method of this class swaps out the rows that siguiente, primero, estaVacio, CantidadRegistros
''' and the get accessors read.
''' </summary>
Public Class clsComprobantes_Compras
  ''' <summary>
  ''' Holds the SQL text of the query being built. Every query method starts it afresh with a plain
  ''' assignment before appending, so no text carries over from an earlier call.
  ''' </summary>
  Private query As String
  ''' <summary>
  ''' Helper used in two ways here. esNumero decides whether a voucher-number filter is added at
  ''' all. obtenerNumeroNoNulo is applied to every scalar SUM read, which is NULL when no rows
  ''' match.
  ''' </summary>
  Private util As New clsUtilidades


  ''' <summary>
  ''' Returns the largest id_comprobante_compra as whatever getCampo gives for the
  ''' idComprobanteCompra alias. It runs consultas rather than consultas_DataSet and reads the
  ''' column after closeConection, so it relies on the first row staying readable on conPostgreSQL
  ''' once the connection is closed. On an empty Comprobantes_Compras table, MAX yields a single row
  ''' holding NULL, not zero rows.
  ''' </summary>
  Public Function MaximoValor() As String
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT MAX(id_comprobante_compra) AS idComprobanteCompra FROM Comprobantes_Compras"
    ' hago la consulta
    conPostgreSQL.consultas(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
    ' devuelvo el valor
    Return conPostgreSQL.getCampo("idComprobanteCompra")
  End Function

  ''' <summary>
  ''' Loads the branch numbers (nro_suc_comprobante_compra) that appear on purchase vouchers and
  ''' returns nothing. The rows stay in conPostgreSQL, to be walked with primero, siguiente and
  ''' estaVacio and read with getnro_suc_comprobante_compra. The query has no ORDER BY, so the order
  ''' of branch numbers is whatever the server returns.
  ''' </summary>
  Public Sub getPuntosDeCompra()
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.nro_suc_comprobante_compra "
    query += "FROM Comprobantes_Compras AS cc "
    ' Grouping on the only selected column collapses repeats, so each branch number appears once
    ' even when many vouchers share it. A stored NULL branch number forms its own single row.
    query += "GROUP BY "
    query += "cc.nro_suc_comprobante_compra"
    ' hago la consulta
    conPostgreSQL.consultas(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Sub


  ''' <summary>
  ''' Builds the main purchase-voucher listing: one row per voucher with formatted number, net, VAT,
  ''' non-taxed amount, special-regime charges, total, payments applied and descriptive columns.
  ''' Each optional filter is added only when given; empty strings and zero ids leave that condition
  ''' out, so with every optional argument empty it lists every voucher that has items. esCtaCte,
  ''' when not empty, must be text CBool accepts (such as True, false, 1 or 0), or CBool throws
  ''' InvalidCastException while the query is being built.
  ''' </summary>
  Public Function getComprobantes_Compras_DataSet(esCtaCte As String, _
                                                  Optional fechaDesde As String = "", _
                                                  Optional fechaHasta As String = "", _
                                                  Optional strTiposFechas As String = "", _
                                                  Optional FiltroNroComprobanteCompra As String = "", _
                                                  Optional FiltroProveedor As String = "", _
                                                  Optional idTipoComprobante As Long = 0, _
                                                  Optional idDeposito As Long = 0, _
                                                  Optional idCondCompra As Long = 0) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.id_comprobante_compra AS ""ID"", "
    ' to_char turns Fecha and Vencimiento into dd/MM/yyyy text, so in the returned data they sort
    ' as strings, not as dates. The query's own ORDER BY uses the raw date column instead.
    query += "to_char(cc.fec_comprobante_compra, 'dd/MM/yyyy') AS ""Fecha"", "
    query += "to_char(cc.fec_venc_comprobante_compra, 'dd/MM/yyyy') AS ""Vencimiento"", "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    ' Voucher numbers are left-padded with zeros to 4 digits for the branch and 8 for the number.
    ' Branch 3 and number 123 give the type description, a space and 0003-00000123. When a value
    ' already has more digits than the width, repeat gets a zero or negative count and returns an
    ' empty string, so the number is shown unpadded.
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
    ' Net per item is quantity times unit net, plus the item percentage of that, plus the voucher
    ' percentage of the result, summed over the voucher's items. For quantity 2, unit net 50, item
    ' percentage -10 and voucher percentage 5: 2*50 = 100, then 100 + (-10*100/100) = 90, then 90
    ' + (5*90/100) = 94.5. The percentages are added, so a discount is stored as a negative
    ' percentage and a surcharge as a positive one.
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","
    ' VAT applies each item's own rate to that item's adjusted net before summing, so items with
    ' different rates are taxed separately. Continuing the net example with a rate of 21:
    ' 21*94.5/100 = 19.845.
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    ' The non-taxed amount is quantity times imp_int_item_comprobante_compra per item. Neither the
    ' item percentage nor the voucher percentage affects it.
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""No Gravado"", "
    ' Special-regime charges come from a subquery correlated on the voucher id and placed outside
    ' any SUM. Each voucher's charges are therefore added once, however many item rows the join
    ' produced. Coalesce turns the NULL of a voucher with no charges into 0.
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += "AS ""Reg. Esp."", "
    ' Total repeats the net, VAT, non-taxed and special-regime expressions instead of using their
    ' aliases, because SQL does not let one output column refer to another's alias. For the
    ' running example, with no non-taxed amount or charges, the total is 94.5 + 19.845 = 114.345.
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"", "
    query += "cc.porc_desc_comprobante_compra AS ""% Desc./Rec."", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "p.cuit_proveedor AS ""CUIT"", "
    query += "coc.des_condicion_compra AS ""Condición"", "
    ' Imputado sums the payments recorded against the voucher in pagos_en_comprobantes_compras.
    ' Like the special-regime charges, it is computed once per voucher outside the item SUMs, and
    ' it is 0 when there are no payments.
    query += "Coalesce( "
    query += "(SELECT SUM(pcc.imp_pago_en_comprobante_compra) "
    query += "FROM pagos_en_comprobantes_compras AS pcc "
    query += "WHERE pcc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " As ""Imputado"", "
    ' Saldo is a constant 0.0 column; the query itself does not compute a balance from Total and
    ' Imputado.
    query += "0.0 As ""Saldo"", "
    query += "cc.nro_remito_comprobante_compra AS ""Remito"", "
    query += "cc.obs_comprobante_compra AS ""Observaciones"", "
    query += "pd.des_producto_deposito AS ""Depósito"", "
    ' Contabilización is returned as the raw accounting date, unlike the formatted Fecha and
    ' Vencimiento, so it keeps its date type in the result.
    query += "cc.fec_contab_comprobante_compra AS ""Contabilización"", "
    query += "o.des_operario AS ""Usuario"" "
    ' The tables are joined with commas and equality conditions, which acts as an inner join. A
    ' voucher with no items, or whose type, supplier, deposit, operator or purchase-condition row
    ' is missing, does not appear in the listing.
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p, "
    query += "Productos_Depositos AS pd, "
    query += "Operarios AS o, "
    query += "Condiciones_Compra AS coc, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.fk_id_producto_deposito = pd.id_producto_deposito "
    query += "AND cc.fk_id_operario = o.id_operario "
    query += "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
    ' CBool converts the text, and string concatenation writes the Boolean as True or False, which
    ' PostgreSQL reads as a boolean literal. So "1" keeps only current-account types and "0" keeps
    ' only the others.
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    ' A zero id means no filter on that column. Any nonzero value is written into the SQL as a
    ' number, so an id that does not exist returns an empty result rather than an error.
    If idTipoComprobante <> 0 Then
      query += "AND cc.fk_id_tipo_comprobante_compra = " & idTipoComprobante & " "
    End If
    If idDeposito <> 0 Then
      query += "AND cc.fk_id_producto_deposito = " & idDeposito & " "
    End If
    If idCondCompra <> 0 Then
      query += "AND cc.fk_id_condicion_compra = " & idCondCompra & " "
    End If
    If FiltroProveedor <> "" Then
      ' The supplier text is wrapped in % so it matches anywhere in the name, and each single
      ' quote is doubled so the text stays inside the SQL literal: ab'c becomes %ab''c%. Any % or
      ' _ the user types keeps its wildcard meaning in ILIKE.
      FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
      ' Matches case-insensitively on either the company name or nom_fan_proveedor. The OR is
      ' parenthesised so it stays inside the surrounding AND conditions.
      query += "AND ((p.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
      query += "OR (p.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
    End If
    If FiltroNroComprobanteCompra <> "" Then
      ' The voucher-number filter is an exact match, not a partial one, and is added only when
      ' util.esNumero accepts the text. Otherwise the filter is dropped and all numbers match.
      If util.esNumero(FiltroNroComprobanteCompra) = True Then
        query += "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteCompra & ") "
      End If
    End If
    ' A date filter needs both dates; with only one, the range is ignored. CDate parses each
    ' string with the current culture, and Format rewrites it as yyyy-MM-dd with 00:00:00 or
    ' 23:59:59 appended. The inclusive BETWEEN then covers both end days up to their last whole
    ' second. A string CDate cannot parse throws an exception.
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      ' strTiposFechas chooses which date column the range applies to. Any value other than the
      ' three listed adds no date condition at all, even though both dates have already been
      ' converted.
      Select Case strTiposFechas
        Case "COMPROBANTE"
          query += "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        Case "CONTABILIZACION"
          query += "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        Case "VENCIMIENTO"
          query += "AND (cc.fec_venc_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
      End Select
    End If
    ' Every selected column that is not an aggregate must appear in GROUP BY, so the
    ' formatted-number expression is repeated here character for character. If one copy is edited
    ' without the others, PostgreSQL rejects the query.
    query += "GROUP BY "
    query += "cc.id_comprobante_compra, "
    query += "to_char(cc.fec_comprobante_compra, 'dd/MM/yyyy') , "
    query += "to_char(cc.fec_venc_comprobante_compra, 'dd/MM/yyyy') , "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra, "
    query += "p.raz_soc_proveedor, "
    query += "p.cuit_proveedor, "
    query += "coc.des_condicion_compra, "
    query += "cc.porc_desc_comprobante_compra, "
    query += "cc.nro_remito_comprobante_compra, "
    query += "cc.obs_comprobante_compra, "
    query += "pd.des_producto_deposito, "
    query += "cc.fec_contab_comprobante_compra, "
    query += "o.des_operario "
    ' Rows are ordered by the raw voucher date and then by the formatted number as text. Vouchers
    ' on the same date are therefore sorted by type description and then by padded branch and
    ' number.
    query += "ORDER BY "
    query += "cc.fec_comprobante_compra, "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra "
    ' hago la consulta
    getComprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns the summed net of purchase vouchers whose accounting date
  ''' (fec_contab_comprobante_compra) falls in the given month and year. It can optionally keep only
  ''' current-account types or only the others. It reads the single aggregate row; SUM over no rows
  ''' still returns one row holding NULL, so that NULL goes through util.obtenerNumeroNoNulo and
  ''' then CDbl.
  ''' </summary>
  Public Function traerNetoPorPeriodo(intMes As Integer, _
                                      intAnio As Integer, Optional ByVal esCtaCte As String = "") As Double
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "AS ""Neto"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    ' Month and year are compared separately with date_part, so intMes must be 1 to 12 to match
    ' anything; a month of 13 gives a NULL sum. The Proveedores join adds no filter beyond
    ' requiring the supplier row to exist.
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & intMes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & intAnio & " "
    ' hago la consulta
    conPostgreSQL.consultas(query)
    ' The zero branch is reached only when the result has no rows at all. Here the value is read
    ' before closeConection, unlike in MaximoValor.
    If conPostgreSQL.estaVacio = False Then
      traerNetoPorPeriodo = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Neto")))
    Else
      traerNetoPorPeriodo = 0
    End If
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns the summed VAT of vouchers accounted in the given month and year, limited to types
  ''' flagged se_incluye_en_libro_iva, using the same per-item rate formula as the listings. Unlike
  ''' traerNetoPorPeriodo, it has no current-account filter. Neither method filters on voucher
  ''' state.
  ''' </summary>
  Public Function traerTotalIVAPorPeriodo(intMes As Integer, _
                                          intAnio As Integer) As Double
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & intMes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & intAnio & " "
    ' hago la consulta
    conPostgreSQL.consultas(query)
    If conPostgreSQL.estaVacio = False Then
      traerTotalIVAPorPeriodo = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("I.V.A.")))
    Else
      traerTotalIVAPorPeriodo = 0
    End If
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns one row per voucher accounted in the given month and year whose type goes in the VAT
  ''' book. The columns cover type codes, raw branch and number, supplier document type and number,
  ''' rate count, net, exempt net, VAT, internal taxes split by kind, special-regime charges split
  ''' by tax, and total. Grouping by voucher makes the item SUMs per voucher, and every Coalesce
  ''' subquery is correlated on the voucher, so each is computed once per row.
  ''' </summary>
  Public Function getComprobantes_Compras_CITICompras_DataSet(Mes As Integer, Anio As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "tcc.id_tipo_comprobante_compra AS ""IDTipo"", "
    query += "tcc.nro_comprobante_citicompras AS ""NroComprobanteCITICompras"", "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "cc.fec_contab_comprobante_compra AS ""Contabilización"", "
    query += "cc.nro_suc_comprobante_compra as ""NroSuc"", "
    query += "cc.nro_comprobante_compra as ""Nro"", "
    query += "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "p.cuit_proveedor AS ""Documento"", "
    query += "cc.estado_comprobante_compra AS ""Estado"", "
    ' CantAlicuotas counts the distinct VAT rates among all the voucher's items, including a rate
    ' of 0. Items at 21, 21 and 0 give 2.
    query += "(SELECT COUNT(DISTINCT porc_iva_item_comprobante_compra) FROM Items_Comprobantes_Compras WHERE fk_id_comprobante_compra = cc.id_comprobante_compra) AS ""CantAlicuotas"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","

    'Totalizar los NetosExentosIVA para mandarlo en el CITI
    query += "Coalesce( "
    ' NetoExentoIVA sums the adjusted net of only those items whose rate is exactly 0. It uses a
    ' separate alias, iccc, so it does not depend on the outer item join, and Coalesce gives 0 to
    ' a voucher with no such items. For items with net 100 at rate 21 and net 40 at rate 0, Neto
    ' is 140 and NetoExentoIVA is 40.
    query += "(SELECT  "
    query += "SUM(((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "FROM items_comprobantes_compras AS iccc "
    query += "WHERE iccc.fk_id_comprobante_compra = cc.id_comprobante_compra AND iccc.porc_iva_item_comprobante_compra = 0) "
    query += ", 0 ) "
    query += "AS ""NetoExentoIVA"", "

    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    ' Imp. Int. Total adds quantity times imp_int for every item, whatever its non-taxed type.
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""Imp. Int. Total"", "
    'Totalizar los Impuestos Int y no Grav para mandarlo en el CITI
    query += "Coalesce( "
    ' Imp. Int. and No Grav. split that same per-item amount by the description of the item's
    ' non-taxed type, matched as the exact texts IMP. INT. and NO GRAV. An item of any other type,
    ' or whose fk_id_tipo_no_gravado_compra has no matching row, counts in Imp. Int. Total but in
    ' neither split column.
    query += "(SELECT SUM(iccc.can_item_comprobante_compra * iccc.imp_int_item_comprobante_compra) "
    query += "FROM items_comprobantes_compras AS iccc, tipos_no_gravados_compras AS tngc  "
    query += "WHERE iccc.fk_id_tipo_no_gravado_compra = tngc.id_tipo_no_gravado_compra "
    query += "AND iccc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND tngc.des_tipo_no_gravado_compra = 'IMP. INT.') "
    query += ", 0 ) "
    query += "AS ""Imp. Int."" , "
    query += "Coalesce( "
    query += "(SELECT SUM(iccc.can_item_comprobante_compra * iccc.imp_int_item_comprobante_compra) "
    query += "FROM items_comprobantes_compras AS iccc, tipos_no_gravados_compras AS tngc  "
    query += "WHERE iccc.fk_id_tipo_no_gravado_compra = tngc.id_tipo_no_gravado_compra "
    query += "AND iccc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND tngc.des_tipo_no_gravado_compra = 'NO GRAV.') "
    query += ", 0 ) "
    query += "AS ""No Grav."" , "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += "AS ""Reg. Esp. Todos"", "

    query += "Coalesce( "
    ' The per-tax columns follow each charge to its regimen and then to that regimen's tax, and
    ' filter on the tax description. IVA, INGRESOS BRUTOS and MUNICIPALIDAD each get their own
    ' column.
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra = 'IVA') "
    query += ", 0 ) "
    query += "AS ""RegEspIVA"",  "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra = 'INGRESOS BRUTOS') "
    query += ", 0 ) "
    query += "AS ""RegEspIB"",  "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra <> 'INGRESOS BRUTOS' AND impc.des_impuesto_compra <> 'IVA' AND impc.des_impuesto_compra <> 'MUNICIPALIDAD') "
    query += ", 0 ) "
    query += "AS ""RegEspOTROS"",  "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra = 'MUNICIPALIDAD') "
    query += ", 0 ) "
    query += "AS ""RegEspMunicipales"",  "

    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Tipos_Documentos AS td, "
    query += "Proveedores AS p, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    ' The supplier's document type is joined so that its code comes out as CodidoTipoDocumento. A
    ' supplier with no matching Tipos_Documentos row drops all its vouchers from the result.
    query += "AND p.fk_id_tipo_documento = td.id_tipo_documento "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    ' Grouping on cc.id_comprobante_compra makes each output row one voucher. The other grouped
    ' columns are listed because they are selected without an aggregate.
    query += "GROUP BY "
    query += "tcc.id_tipo_comprobante_compra, "
    query += "tcc.nro_comprobante_citicompras, "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "cc.fec_contab_comprobante_compra, "
    query += "cc.nro_suc_comprobante_compra, "
    query += "cc.nro_comprobante_compra, "
    query += "td.cod_tipo_documento, "
    query += "p.raz_soc_proveedor, "
    query += "p.cuit_proveedor, "
    query += "cc.estado_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"

    ' hago la consulta
    getComprobantes_Compras_CITICompras_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function


  ''' <summary>
  ''' Builds exactly the same SQL text as getComprobantes_Compras_CITICompras_DataSet, so it returns
  ''' the same columns and rows for the same month and year. A change to either method has to be
  ''' copied to the other to keep them equal.
  ''' </summary>
  Public Function getComprobantes_Compras_LIBRO_IVA_DIGITAL_COMPRAS_CBTE_DataSet(Mes As Integer, Anio As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "tcc.id_tipo_comprobante_compra AS ""IDTipo"", "
    query += "tcc.nro_comprobante_citicompras AS ""NroComprobanteCITICompras"", "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "cc.fec_contab_comprobante_compra AS ""Contabilización"", "
    query += "cc.nro_suc_comprobante_compra as ""NroSuc"", "
    query += "cc.nro_comprobante_compra as ""Nro"", "
    query += "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "p.cuit_proveedor AS ""Documento"", "
    query += "cc.estado_comprobante_compra AS ""Estado"", "
    query += "(SELECT COUNT(DISTINCT porc_iva_item_comprobante_compra) FROM Items_Comprobantes_Compras WHERE fk_id_comprobante_compra = cc.id_comprobante_compra) AS ""CantAlicuotas"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","

    query += "Coalesce( "
    query += "(SELECT  "
    query += "SUM(((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "FROM items_comprobantes_compras AS iccc "
    query += "WHERE iccc.fk_id_comprobante_compra = cc.id_comprobante_compra AND iccc.porc_iva_item_comprobante_compra = 0) "
    query += ", 0 ) "
    query += "AS ""NetoExentoIVA"", "

    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""Imp. Int. Total"", "
    'Totalizar los Impuestos Int y no Grav para mandarlo en el CITI
    query += "Coalesce( "
    query += "(SELECT SUM(iccc.can_item_comprobante_compra * iccc.imp_int_item_comprobante_compra) "
    query += "FROM items_comprobantes_compras AS iccc, tipos_no_gravados_compras AS tngc  "
    query += "WHERE iccc.fk_id_tipo_no_gravado_compra = tngc.id_tipo_no_gravado_compra "
    query += "AND iccc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND tngc.des_tipo_no_gravado_compra = 'IMP. INT.') "
    query += ", 0 ) "
    query += "AS ""Imp. Int."" , "
    query += "Coalesce( "
    query += "(SELECT SUM(iccc.can_item_comprobante_compra * iccc.imp_int_item_comprobante_compra) "
    query += "FROM items_comprobantes_compras AS iccc, tipos_no_gravados_compras AS tngc  "
    query += "WHERE iccc.fk_id_tipo_no_gravado_compra = tngc.id_tipo_no_gravado_compra "
    query += "AND iccc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND tngc.des_tipo_no_gravado_compra = 'NO GRAV.') "
    query += ", 0 ) "
    query += "AS ""No Grav."" , "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += "AS ""Reg. Esp. Todos"", "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra = 'IVA') "
    query += ", 0 ) "
    query += "AS ""RegEspIVA"",  "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra = 'INGRESOS BRUTOS') "
    query += ", 0 ) "
    query += "AS ""RegEspIB"",  "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra <> 'INGRESOS BRUTOS' AND impc.des_impuesto_compra <> 'IVA' AND impc.des_impuesto_compra <> 'MUNICIPALIDAD') "
    query += ", 0 ) "
    query += "AS ""RegEspOTROS"",  "

    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc, regimenes_especiales AS re, impuestos_compras as impc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra AND recc.fk_id_regimen_especial = re.id_regimen_especial AND re.fk_id_impuesto_compra = impc.id_impuesto_compra AND impc.des_impuesto_compra = 'MUNICIPALIDAD') "
    query += ", 0 ) "
    query += "AS ""RegEspMunicipales"",  "

    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Tipos_Documentos AS td, "
    query += "Proveedores AS p, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND p.fk_id_tipo_documento = td.id_tipo_documento "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    query += "GROUP BY "
    query += "tcc.id_tipo_comprobante_compra, "
    query += "tcc.nro_comprobante_citicompras, "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "cc.fec_contab_comprobante_compra, "
    query += "cc.nro_suc_comprobante_compra, "
    query += "cc.nro_comprobante_compra, "
    query += "td.cod_tipo_documento, "
    query += "p.raz_soc_proveedor, "
    query += "p.cuit_proveedor, "
    query += "cc.estado_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"

    ' hago la consulta
    getComprobantes_Compras_LIBRO_IVA_DIGITAL_COMPRAS_CBTE_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function


  ''' <summary>
  ''' Returns the same accounting-month net sum as traerNetoPorPeriodo, with the current-account
  ''' flag as the first argument. It has no Proveedores join, so it also counts vouchers whose
  ''' supplier row is missing.
  ''' </summary>
  Public Function getImporte_ComprobantesComprasPorMes(esCtaCte As String, _
                                                       intMes As Integer, _
                                                       intAnio As Integer) As Double
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & intMes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & intAnio & " "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    ' hago la consulta
    conPostgreSQL.consultas(query)
    If conPostgreSQL.estaVacio = False Then
      getImporte_ComprobantesComprasPorMes = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Neto")))
    Else
      getImporte_ComprobantesComprasPorMes = 0
    End If
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns one row per voucher and VAT rate, for vouchers accounted in the month and year whose
  ''' type is in the VAT book and discriminates VAT. Neto, I.V.A. and Imp. Int. Total cover only
  ''' that rate's items. CantAlicuotas, NetoExentoIVA, NetoGravado and the special-regime part of
  ''' Total are per-voucher values repeated on each row. Net 100 at rate 21 plus net 200 at 10.5
  ''' gives two rows, (21, Neto 100, I.V.A. 21) and (10.5, Neto 200, I.V.A. 21), both with
  ''' NetoGravado 300.
  ''' </summary>
  Public Function getComprobantes_Compras_LIBRO_IVA_DIGITAL_COMPRAS_ALICUOTAS_DataSet(Mes As Integer, Anio As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "tcc.id_tipo_comprobante_compra AS ""IDTipo"", "
    query += "tcc.nro_comprobante_citicompras AS ""NroComprobanteCITICompras"", "
    query += "tcc.discrimina_iva AS ""DiscriminaIVA"", "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "cc.fec_contab_comprobante_compra AS ""Contabilización"", "
    query += "cc.nro_suc_comprobante_compra as ""NroSuc"", "
    query += "cc.nro_comprobante_compra as ""Nro"", "
    query += "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "p.cuit_proveedor AS ""Documento"", "
    query += "cc.estado_comprobante_compra AS ""Estado"", "
    ' The rate is both selected and grouped, so it labels each row; a voucher with a single rate
    ' gives a single row.
    query += "icc.porc_iva_item_comprobante_compra AS ""IVA"",   "
    query += "(SELECT COUNT(DISTINCT porc_iva_item_comprobante_compra) FROM Items_Comprobantes_Compras WHERE fk_id_comprobante_compra = cc.id_comprobante_compra) AS ""CantAlicuotas"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","

    query += "Coalesce( "
    query += "(SELECT  "
    query += "SUM(((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "FROM items_comprobantes_compras AS iccc "
    query += "WHERE iccc.fk_id_comprobante_compra = cc.id_comprobante_compra AND iccc.porc_iva_item_comprobante_compra = 0) "
    query += ", 0 ) "
    query += "AS ""NetoExentoIVA"", "

    query += "Coalesce( "
    ' NetoGravado is the complement of NetoExentoIVA: the adjusted net of the voucher's items
    ' whose rate is not 0, across all rates, not just the rate of the row.
    query += "(SELECT  "
    query += "SUM(((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "FROM items_comprobantes_compras AS iccc "
    query += "WHERE iccc.fk_id_comprobante_compra = cc.id_comprobante_compra AND iccc.porc_iva_item_comprobante_compra <> 0) "
    query += ", 0 ) "
    query += "AS ""NetoGravado"", "

    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""Imp. Int. Total"", "
    ' Total adds the whole voucher's special-regime charges to each rate row. Adding Total over
    ' the rows of one voucher therefore counts those charges once per rate.
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Tipos_Documentos AS td, "
    query += "Proveedores AS p, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND p.fk_id_tipo_documento = td.id_tipo_documento "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    ' Types that do not discriminate VAT are left out entirely, so their vouchers have no rows
    ' here even when the type goes in the VAT book.
    query += "AND tcc.discrimina_iva = True "
    query += "GROUP BY "
    query += "tcc.id_tipo_comprobante_compra, "
    query += "tcc.nro_comprobante_citicompras, "
    query += "tcc.discrimina_iva, "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "cc.fec_contab_comprobante_compra, "
    query += "cc.nro_suc_comprobante_compra, "
    query += "cc.nro_comprobante_compra, "
    query += "td.cod_tipo_documento, "
    query += "p.raz_soc_proveedor, "
    query += "p.cuit_proveedor, "
    query += "cc.estado_comprobante_compra, "
    query += "icc.porc_iva_item_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"

    ' hago la consulta
    getComprobantes_Compras_LIBRO_IVA_DIGITAL_COMPRAS_ALICUOTAS_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function


  ''' <summary>
  ''' Builds the same SQL text as
  ''' getComprobantes_Compras_LIBRO_IVA_DIGITAL_COMPRAS_ALICUOTAS_DataSet. The two return identical
  ''' results and must be changed together.
  ''' </summary>
  Public Function getComprobantes_Compras_AlicuotasIVA_CITICompras_DataSet(Mes As Integer, Anio As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "tcc.id_tipo_comprobante_compra AS ""IDTipo"", "
    query += "tcc.nro_comprobante_citicompras AS ""NroComprobanteCITICompras"", "
    query += "tcc.discrimina_iva AS ""DiscriminaIVA"", "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "cc.fec_contab_comprobante_compra AS ""Contabilización"", "
    query += "cc.nro_suc_comprobante_compra as ""NroSuc"", "
    query += "cc.nro_comprobante_compra as ""Nro"", "
    query += "td.cod_tipo_documento AS ""CodidoTipoDocumento"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "p.cuit_proveedor AS ""Documento"", "
    query += "cc.estado_comprobante_compra AS ""Estado"", "
    query += "icc.porc_iva_item_comprobante_compra AS ""IVA"",   "
    query += "(SELECT COUNT(DISTINCT porc_iva_item_comprobante_compra) FROM Items_Comprobantes_Compras WHERE fk_id_comprobante_compra = cc.id_comprobante_compra) AS ""CantAlicuotas"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","

    'Totalizar los NetosExentosIVA para mandarlo en el CITI
    query += "Coalesce( "
    query += "(SELECT  "
    query += "SUM(((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "FROM items_comprobantes_compras AS iccc "
    query += "WHERE iccc.fk_id_comprobante_compra = cc.id_comprobante_compra AND iccc.porc_iva_item_comprobante_compra = 0) "
    query += ", 0 ) "
    query += "AS ""NetoExentoIVA"", "

    query += "Coalesce( "
    query += "(SELECT  "
    query += "SUM(((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra) + ((iccc.porc_desc_item_comprobante_compra * (iccc.can_item_comprobante_compra * iccc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "FROM items_comprobantes_compras AS iccc "
    query += "WHERE iccc.fk_id_comprobante_compra = cc.id_comprobante_compra AND iccc.porc_iva_item_comprobante_compra <> 0) "
    query += ", 0 ) "
    query += "AS ""NetoGravado"", "

    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""Imp. Int. Total"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Tipos_Documentos AS td, "
    query += "Proveedores AS p, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND p.fk_id_tipo_documento = td.id_tipo_documento "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    query += "AND tcc.discrimina_iva = True "
    query += "GROUP BY "
    query += "tcc.id_tipo_comprobante_compra, "
    query += "tcc.nro_comprobante_citicompras, "
    query += "tcc.discrimina_iva, "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "cc.fec_contab_comprobante_compra, "
    query += "cc.nro_suc_comprobante_compra, "
    query += "cc.nro_comprobante_compra, "
    query += "td.cod_tipo_documento, "
    query += "p.raz_soc_proveedor, "
    query += "p.cuit_proveedor, "
    query += "cc.estado_comprobante_compra, "
    query += "icc.porc_iva_item_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"

    ' hago la consulta
    getComprobantes_Compras_AlicuotasIVA_CITICompras_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function


  ''' <summary>
  ''' Lists a supplier's active vouchers that are not credit notes, with their total, balance and
  ''' empty columns for entering a payment. Saldo is the total minus payments already applied. The
  ''' query does not drop vouchers whose Saldo is zero or negative, so fully paid vouchers come back
  ''' too. By default only vouchers with genera_cta_cte set are returned;
  ''' boolTraerLosQueNoGeneraCtaCte = True lifts that restriction.
  ''' </summary>
  Public Function getComprobantes_Compras_Impagos_DataSet(esCtaCte As String, _
                                                          idProveedor As Long, _
                                                          Optional fechaDesde As String = "", _
                                                          Optional fechaHasta As String = "", _
                                                          Optional FiltroNroComprobanteCompra As String = "", _
                                                          Optional ByVal boolTraerLosQueNoGeneraCtaCte As Boolean = False) As DataSet

    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
    ' Neto gets an unquoted alias, which PostgreSQL folds to lower case. The column therefore
    ' arrives as neto, unlike the quoted aliases around it.
    query += "Coalesce( "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += ") AS Neto, "
    ' Saldo = item total (net + VAT + internal) + special-regime charges − payments applied. A
    ' voucher with item total 1000, charges 30 and payments 500 has Saldo 530. The item part has
    ' its own Coalesce, and the charges and payments each come from a correlated subquery with
    ' Coalesce to 0, so a voucher with no charges or payments still gets a number.
    query += "Coalesce( "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += ", 0 ) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " - "
    query += "Coalesce( "
    query += "(SELECT SUM(pcc.imp_pago_en_comprobante_compra) "
    query += "FROM Pagos_en_Comprobantes_Compras AS pcc "
    query += "WHERE pcc.fk_id_comprobante_compra = cc.id_comprobante_compra)"
    query += ",0) "
    query += "AS ""Saldo"", "
    ' Pago, SaldoNeto and Incluir are constant columns (0.0, 0.0 and False). They carry no data
    ' from the database; they only make those columns part of the result.
    query += "0.0 AS ""Pago"", "
    ' Total repeats Saldo's expression without subtracting payments, so Total − Saldo is the
    ' amount already paid.
    query += "Coalesce( "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += ", 0 ) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"", "
    query += "0.0 AS ""SaldoNeto"", "
    query += "False AS ""Incluir"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "

    ' Only vouchers in state activo, of types whose es_nc is false, are listed, so credit notes
    ' never appear here. The state is compared as the exact lower-case text activo.
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND tcc.es_nc = 'false' "

    If boolTraerLosQueNoGeneraCtaCte = False Then
      query += "AND cc.genera_cta_cte = True "
    End If


    ' idProveedor always filters; a zero or unknown id yields an empty result.
    query += "AND p.id_proveedor = " & idProveedor & " "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    If FiltroNroComprobanteCompra <> "" Then
      If util.esNumero(FiltroNroComprobanteCompra) = True Then
        query += "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteCompra & ") "
      End If
    End If
    ' Here the date range applies only to the voucher date, with the same whole-day expansion as
    ' the main listing.
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query += "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If
    ' Only the voucher id, date and formatted number are grouped, because they are the only plain
    ' columns selected. The constant columns need no grouping.
    query += "GROUP BY "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"
    ' hago la consulta
    getComprobantes_Compras_Impagos_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Variant of the unpaid-voucher list with the same supplier, state, credit-note,
  ''' current-account, number and date filters. It differs in several ways: no genera_cta_cte
  ''' filter, no Neto, Total or SaldoNeto columns, and unpadded voucher numbers. It also has a WHERE
  ''' condition that keeps only vouchers whose balance exceeds Global_dblRedondeo.
  ''' </summary>
  Public Function getComprobantes_Compras_Impagos_OLD_DataSet(esCtaCte As String, _
                                                          idProveedor As Long, _
                                                          Optional fechaDesde As String = "", _
                                                          Optional fechaHasta As String = "", _
                                                          Optional FiltroNroComprobanteCompra As String = "") As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    ' The number is not padded here: branch 3 and number 123 give the type description, a space
    ' and 3-123.
    query += "tcc.des_tipo_comprobante_compra || ' ' || "
    query += "cc.nro_suc_comprobante_compra || '-' || "
    query += "cc.nro_comprobante_compra AS ""Comprobante"", "
    query += "Coalesce( "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += ", 0 ) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " - "
    query += "Coalesce( "
    query += "(SELECT SUM(pcc.imp_pago_en_comprobante_compra) "
    query += "FROM Pagos_en_Comprobantes_Compras AS pcc "
    query += "WHERE pcc.fk_id_comprobante_compra = cc.id_comprobante_compra)"
    query += ",0) "
    query += "AS ""Saldo"", "
    query += "0.0 AS ""Pago"", "
    query += "False AS ""Incluir"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "

    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND tcc.es_nc = 'false' "

    query += "AND p.id_proveedor = " & idProveedor & " "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    If FiltroNroComprobanteCompra <> "" Then
      If util.esNumero(FiltroNroComprobanteCompra) = True Then
        query += "AND (cc.nro_comprobante_compra = " & FiltroNroComprobanteCompra & ") "
      End If
    End If
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query += "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If
    ' This condition recomputes each voucher's balance from scratch, because a WHERE clause cannot
    ' use the Saldo alias or the outer query's aggregates. Only vouchers whose balance is greater
    ' than Global_dblRedondeo pass. With a threshold of 0.01, a balance of 0.005 is dropped and
    ' 0.02 is kept.
    query += "AND ("
    query += "Coalesce( "
    query += "(SELECT "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    ' The subquery declares its own alias icc over items_comprobantes_compras, which hides the
    ' outer icc. Its SUMs therefore run over all items of the voucher, independently of the outer
    ' join row.
    query += "FROM items_comprobantes_compras AS icc "
    query += "WHERE  icc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " - "
    query += "Coalesce( "
    query += "(SELECT SUM(pcc.imp_pago_en_comprobante_compra) "
    query += "FROM Pagos_en_Comprobantes_Compras AS pcc "
    query += "WHERE pcc.fk_id_comprobante_compra = cc.id_comprobante_compra)"
    query += ",0) "
    ' The threshold is formatted with the invariant culture so that the decimal separator is
    ' always a dot, as SQL needs, whatever the machine's regional settings. A comma would split
    ' the number into two values.
    query += " > " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")  "
    query += "GROUP BY "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "tcc.des_tipo_comprobante_compra || ' ' || "
    query += "cc.nro_suc_comprobante_compra || '-' || "
    query += "cc.nro_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"
    ' hago la consulta
    getComprobantes_Compras_Impagos_OLD_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function


  ''' <summary>
  ''' Returns purchase totals (net, VAT, non-taxed, special-regime charges and total) for vouchers
  ''' accounted in an optional date range. The totals can be grouped by one supplier address field
  ''' and broken down by the supplier's IVA situation. FiltroTexto filters on the same field that
  ''' FiltroAgrupadoPor names, so it has no effect when no grouping field is chosen.
  ''' </summary>
  Public Function getComprobantes_Compras_Agrupadas_DataSet(esCtaCte As String, _
                                                            Optional fechaDesde As String = "", _
                                                            Optional fechaHasta As String = "", _
                                                            Optional FiltroAgrupadoPor As String = "", _
                                                            Optional FiltroTexto As String = "", _
                                                            Optional ByVal discriminarSitIVA As Boolean = False)
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    ' FiltroAgrupadoPor is LOCALIDAD, CODIGO POSTAL, PROVINCIA or BARRIO. With any other
    ' value no grouping column is selected or grouped, so the totals come in a single row, or one
    ' row per IVA situation when that is shown.
    Select Case FiltroAgrupadoPor
      Case "LOCALIDAD"
        query += "p.loc_proveedor AS ""Localidad"", "
      Case "CODIGO POSTAL"
        query += "p.cp_proveedor AS ""Código Postal"", "
      Case "PROVINCIA"
        query += "p.prov_proveedor AS ""Provincia"", "
      Case "BARRIO"
        query += "p.barrio_proveedor AS ""Barrio"", "
    End Select
    ' With discriminarSitIVA, three pieces must stay in step: this column, the tipos_iva table in
    ' FROM with its join condition, and the entry in GROUP BY. Leaving one out makes the query
    ' invalid or cross-joins every IVA situation.
    If discriminarSitIVA = True Then
      query += "ti.des_tipo_iva AS ""Sit.IVA"", "
    End If
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""No Gravado"", "
    query += "( "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    ' A group can hold many vouchers, so the charges are summed over the ids collected by
    ' array_agg(DISTINCT ...). Each voucher's charges are then counted once, whatever its number
    ' of items. With vouchers 7 and 9 in a group, the subquery sums the charges whose voucher id
    ' is 7 or 9.
    query += "WHERE recc.fk_id_comprobante_compra = ANY (array_agg(DISTINCT cc.id_comprobante_compra))) "
    query += ", 0 ) "
    query += " ) "
    query += "AS ""Reg. Esp."", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "( "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = ANY (array_agg(DISTINCT cc.id_comprobante_compra))) "
    query += ", 0 ) "
    query += ") "
    query += " AS ""Total"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    If discriminarSitIVA = True Then
      query += "tipos_iva AS ti, "
    End If
    query += "Proveedores AS p, "
    query += "Condiciones_Compra AS coc, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
    If discriminarSitIVA = True Then
      query += "AND p.fk_id_tipo_iva = ti.id_tipo_iva "
    End If
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    ' This date range applies to the accounting date, not the voucher date.
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query += "AND (cc.fec_contab_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If
    If FiltroTexto <> "" Then
      ' The text is wrapped in % and its single quotes are doubled, as in the supplier filter of
      ' the main listing, and then matched with ILIKE against the grouping field. With
      ' FiltroAgrupadoPor empty or unrecognised, the text is prepared but no condition is added.
      FiltroTexto = "%" & Replace(FiltroTexto, "'", "''") & "%"
      Select Case FiltroAgrupadoPor
        Case "LOCALIDAD"
          query += "AND (p.loc_proveedor ILIKE '" & FiltroTexto & "') "
        Case "CODIGO POSTAL"
          query += "AND (p.cp_proveedor ILIKE '" & FiltroTexto & "') "
        Case "PROVINCIA"
          query += "AND (p.prov_proveedor ILIKE '" & FiltroTexto & "') "
        Case "BARRIO"
          query += "AND (p.barrio_proveedor ILIKE '" & FiltroTexto & "') "
      End Select
    End If
    ' GROUP BY is assembled separately so that the comma between the grouping field and the IVA
    ' situation is written only when both are present.
    Dim strGroupBy As String = ""
    Select Case FiltroAgrupadoPor
      Case "LOCALIDAD"
        strGroupBy += "p.loc_proveedor "
      Case "CODIGO POSTAL"
        strGroupBy += "p.cp_proveedor "
      Case "PROVINCIA"
        strGroupBy += "p.prov_proveedor "
      Case "BARRIO"
        strGroupBy += "p.barrio_proveedor "
    End Select
    If discriminarSitIVA = True Then
      If strGroupBy <> "" Then strGroupBy += ", "
      strGroupBy += "ti.des_tipo_iva  "
    End If
    If strGroupBy <> "" Then
      query += "GROUP BY " & strGroupBy
    End If
    query += "ORDER BY "
    ' With IVA situation shown, rows are ordered by the grouping field, or by the IVA situation
    ' when there is no grouping field. Without it they are ordered by Total, largest first,
    ' repeating the Total expression because ORDER BY cannot refer to a quoted output alias
    ' inside an expression.
    If discriminarSitIVA = True Then
      Select Case FiltroAgrupadoPor
        Case "LOCALIDAD"
          query += "p.loc_proveedor "
        Case "CODIGO POSTAL"
          query += "p.cp_proveedor "
        Case "PROVINCIA"
          query += "p.prov_proveedor "
        Case "BARRIO"
          query += "p.barrio_proveedor "
        Case Else
          query += "ti.des_tipo_iva "
      End Select
    Else
      query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
      query += "+ "
      query += "(cc.porc_desc_comprobante_compra * "
      query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
      query += "/ 100) ) "
      query += "+ "
      query += "SUM(icc.porc_iva_item_comprobante_compra * "
      query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
      query += "+ "
      query += "(cc.porc_desc_comprobante_compra * "
      query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
      query += "/ 100) ) "
      query += "/ 100) "
      query += "+ "
      query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
      query += "+ "
      query += "( "
      query += "Coalesce( "
      query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
      query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
      query += "WHERE recc.fk_id_comprobante_compra = ANY (array_agg(DISTINCT cc.id_comprobante_compra))) "
      query += ", 0 ) "
      query += ") "
      query += "DESC "
    End If
    ' hago la consulta
    getComprobantes_Compras_Agrupadas_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns the VAT book listing: one row per voucher accounted in the given month and year whose
  ''' type goes in the VAT book. Each row has the abbreviated type, padded number, supplier name,
  ''' tax ids and state, plus the usual net, VAT, non-taxed, special-regime and total amounts. No
  ''' state filter is applied; Estado is returned for every row.
  ''' </summary>
  Public Function getComprobantes_Compras_LibroIVA_DataSet(Mes As Integer, Anio As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "tcc.id_tipo_comprobante_compra AS ""IDTipo"", "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "cc.fec_contab_comprobante_compra AS ""Contabilización"", "
    ' Shortens the type description by plain substring replacement: Factura becomes FC, Nota
    ' Credito becomes NC and Nota Debito becomes ND, so Factura A becomes FC A. The match is
    ' case-sensitive and only these exact spellings change. The same expression is repeated in
    ' GROUP BY.
    query += "replace(replace(replace(tcc.des_tipo_comprobante_compra, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND') "
    query += " AS ""Tipo"", "
    ' Padded number without the type prefix: branch 3 and number 123 give 0003-00000123.
    query += "repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra || '-' || repeat('0', 8 - length(text(cc.nro_comprobante_compra))) || cc.nro_comprobante_compra AS ""Número"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "p.cuit_proveedor AS ""CUIT"", "
    query += "p.ib_proveedor AS ""I.B."", "
    query += "cc.estado_comprobante_compra AS ""Estado"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "As ""Neto"","
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100)  as ""I.V.A."", "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) as ""No Gravado"", "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += "AS ""Reg. Esp."", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Total"" "
    query += "FROM Comprobantes_compras AS cc, "
    query += "Tipos_Comprobantes_compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    query += "GROUP BY "
    query += "tcc.id_tipo_comprobante_compra, "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "cc.fec_contab_comprobante_compra, "
    query += "replace(replace(replace(tcc.des_tipo_comprobante_compra, 'Factura', 'FC'), 'Nota Credito', 'NC'), 'Nota Debito', 'ND'), "
    query += "repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra || '-' || repeat('0', 8 - length(text(cc.nro_comprobante_compra))) || cc.nro_comprobante_compra, "
    query += "p.raz_soc_proveedor, "
    query += "p.cuit_proveedor, "
    query += "p.ib_proveedor, "
    query += "cc.estado_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"
    ' hago la consulta
    getComprobantes_Compras_LibroIVA_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns VAT book totals for one month and year, grouped by the supplier's IVA situation and
  ''' the item VAT rate, for active vouchers whose type goes in the VAT book. esNC selects either
  ''' credit notes or everything else, so a full summary takes one call with True and one with
  ''' False. Special-regime charges are not part of any column here.
  ''' </summary>
  Public Function getTotales_Comprobantes_Compras_LibroIVA_DataSet(Mes As Integer, Anio As Integer, esNC As Boolean) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "ti.des_tipo_iva as ""SitIVA"", "
    query += "icc.porc_iva_item_comprobante_compra AS ""TasaIVA"", "
    ' Neto is the same adjusted item net as elsewhere, written without the extra parentheses:
    ' base, plus the item percentage of base, plus the voucher percentage of that, summed. For
    ' base 100, item percentage -10 and voucher percentage 5, the item contributes 94.5.
    query += "SUM(icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100 + (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100) * cc.porc_desc_comprobante_compra / 100) AS ""Neto"", "
    ' IVA multiplies that adjusted net by the item rate. All items in a group share one rate,
    ' because the rate is a grouping column.
    query += "SUM((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100 + (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100) * cc.porc_desc_comprobante_compra / 100) * icc.porc_iva_item_comprobante_compra / 100) AS ""IVA"", "
    ' TotalImpuestosInternos uses the absolute quantity, so an item with quantity -2 and imp_int 5
    ' adds 10 here. Total, further on, uses the signed quantity and adds -10 for the same item.
    query += "SUM(ABS(icc.can_item_comprobante_compra) * icc.imp_int_item_comprobante_compra) AS ""TotalImpuestosInternos"", "
    ' Total is net plus VAT plus internal taxes per item. One divisor carries ::double precision,
    ' which makes that division use floating point even when both operands are integers.
    query += "SUM(icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100 + (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100::double precision) * cc.porc_desc_comprobante_compra / 100 + (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100 + (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra + icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) / 100) * cc.porc_desc_comprobante_compra / 100) * icc.porc_iva_item_comprobante_compra / 100 + icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra) AS ""Total"" "
    query += "FROM comprobantes_compras cc, "
    query += "tipos_comprobantes_compras tcc, "
    query += "items_comprobantes_compras icc, "
    query += "proveedores p, "
    query += "condiciones_compra coc, "
    query += "tipos_iva ti "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
    query += "AND p.fk_id_tipo_iva = ti.id_tipo_iva "
    query += "AND cc.id_comprobante_compra = icc.fk_id_comprobante_compra "
    query += "AND date_part('month', cc.fec_contab_comprobante_compra) = " & Mes & " "
    query += "AND date_part('year', cc.fec_contab_comprobante_compra) = " & Anio & " "
    query += "AND tcc.se_incluye_en_libro_iva = True "
    ' esNC.ToString gives True or False and ToLower turns it into true or false, a string literal
    ' that PostgreSQL compares as a boolean.
    query += "AND tcc.es_nc = '" & esNC.ToString.ToLower & "' "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "GROUP BY "
    query += "ti.des_tipo_iva, "
    query += "icc.porc_iva_item_comprobante_compra "
    ' Rows are ordered by IVA situation, then by rate from highest to lowest within each
    ' situation.
    query += "ORDER BY "
    query += "ti.des_tipo_iva, "
    query += "icc.porc_iva_item_comprobante_compra DESC "
    ' hago la consulta
    getTotales_Comprobantes_Compras_LibroIVA_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Lists a supplier's active vouchers that have genera_cta_cte set, either credit notes or not
  ''' according to esNC, dated after the start of fechaDesde. It leaves out vouchers whose id
  ''' appears in Notas_Creditos_Compras_en_pagos. Each row carries the voucher total as Importe and
  ''' the payments applied, negated, as Pago.
  ''' </summary>
  Public Function getComprobantes_Compras_x_idProveedor_DesdeFecha_DataSet(idProveedor As Long, esNC As Boolean, fechaDesde As String, esCtaCte As String) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "to_char(cc.fec_comprobante_compra, 'dd/MM/yyyy') AS ""Fecha"", "
    query += "to_char(cc.fec_venc_comprobante_compra, 'dd/MM/yyyy') AS ""Vencimiento"", "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Importe"", "
    ' Pago is the sum of payments multiplied by -1, with Coalesce turning no payments into 0.
    ' Payments of 200 and 50 give -250, so Importe + Pago is the amount still owed.
    query += "(Coalesce( "
    query += "(SELECT SUM(pcc.imp_pago_en_comprobante_compra) "
    query += "FROM Pagos_en_Comprobantes_Compras AS pcc "
    query += "WHERE pcc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ",0) * -1) "
    query += "AS ""Pago"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "cc.nro_remito_comprobante_compra AS ""Remito"", "
    query += "cc.obs_comprobante_compra AS ""Observaciones"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND cc.fk_id_proveedor = " & idProveedor & " "
    ' LCase on a Boolean converts it to True or False text and lowers it to true or false, the
    ' string literal form used for es_nc elsewhere.
    query += "AND tcc.es_nc = '" & LCase(esNC) & "' "
    query += "AND cc.genera_cta_cte = True "
    ' Excludes vouchers whose id appears in Notas_Creditos_Compras_en_pagos. Under SQL's rules for
    ' NOT IN, a single NULL fk_id_comprobante_compra in that table makes the condition unknown for
    ' every voucher, and the result is empty.
    query += "AND cc.id_comprobante_compra NOT IN "
    query += "(SELECT nccp.fk_id_comprobante_compra "
    query += "FROM Notas_Creditos_Compras_en_pagos AS nccp) "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    If fechaDesde <> "" Then
      ' The start is set one second into the day and compared with >. A voucher stamped at
      ' midnight or at 00:00:01 of fechaDesde is excluded, while later times that day pass. If the
      ' column holds only dates, they compare as midnight and the whole start day is excluded.
      ' There is no end date.
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:01"
      query += "AND (cc.fec_comprobante_compra > '" & fechaDesde & "') "
    End If
    query += "GROUP BY "
    query += "cc.id_comprobante_compra, "
    query += "to_char(cc.fec_comprobante_compra, 'dd/MM/yyyy'), "
    query += "to_char(cc.fec_venc_comprobante_compra, 'dd/MM/yyyy'), "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra, "
    query += "p.raz_soc_proveedor, "
    query += "cc.nro_remito_comprobante_compra, "
    query += "cc.obs_comprobante_compra "
    query += "ORDER BY "
    ' Rows are ordered by voucher date, then by the formatted voucher number.
    query += "cc.fec_comprobante_compra, "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra "
    ' hago la consulta
    getComprobantes_Compras_x_idProveedor_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Same listing as getComprobantes_Compras_x_idProveedor_DesdeFecha_DataSet, fixed to credit
  ''' notes, but without the Pago column and without the Notas_Creditos_Compras_en_pagos exclusion.
  ''' Credit notes whose id is in that table are listed as well.
  ''' </summary>
  Public Function getNotas_de_Creditos_x_idProveedor_DesdeFecha_DataSet(idProveedor As Long, fechaDesde As String, esCtaCte As String) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "to_char(cc.fec_comprobante_compra, 'dd/MM/yyyy') AS ""Fecha"", "
    query += "to_char(cc.fec_venc_comprobante_compra, 'dd/MM/yyyy') AS ""Vencimiento"", "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    query += " AS ""Importe"", "
    query += "p.raz_soc_proveedor AS ""Proveedor"", "
    query += "cc.nro_remito_comprobante_compra AS ""Remito"", "
    query += "cc.obs_comprobante_compra AS ""Observaciones"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND cc.fk_id_proveedor = " & idProveedor & " "
    query += "AND tcc.es_nc = 'true' "
    query += "AND cc.genera_cta_cte = True "

    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    If fechaDesde <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:01"
      query += "AND (cc.fec_comprobante_compra > '" & fechaDesde & "') "
    End If
    query += "GROUP BY "
    query += "cc.id_comprobante_compra, "
    query += "to_char(cc.fec_comprobante_compra, 'dd/MM/yyyy'), "
    query += "to_char(cc.fec_venc_comprobante_compra, 'dd/MM/yyyy'), "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra, "
    query += "p.raz_soc_proveedor, "
    query += "cc.nro_remito_comprobante_compra, "
    query += "cc.obs_comprobante_compra "
    query += "ORDER BY "
    query += "cc.fec_comprobante_compra, "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra "
    ' hago la consulta
    getNotas_de_Creditos_x_idProveedor_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function


  ''' <summary>
  ''' Returns the distinct accounting years as Ano, in ascending order. date_part yields double
  ''' precision, so each year comes back as a floating-point number. Vouchers with a NULL accounting
  ''' date form a NULL year, which sorts last.
  ''' </summary>
  Public Function getAnos_Contabilizacion_Comprobantes_Compras_DataSet() As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "date_part('year', cc.fec_contab_comprobante_compra) As Ano "
    query += "FROM Comprobantes_Compras AS cc "
    query += "GROUP BY date_part('year', cc.fec_contab_comprobante_compra) "
    query += "ORDER BY date_part('year', cc.fec_contab_comprobante_compra) "
    ' hago la consulta
    getAnos_Contabilizacion_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns each month number that has at least one voucher accounted in it, in any year, together
  ''' with its name in Spanish. Months are merged across years, so there are at most 12 rows, plus a
  ''' NULL row if any voucher has no accounting date.
  ''' </summary>
  Public Function getMeses_Contabilizacion_Comprobantes_Compras_DataSet() As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "date_part('month', cc.fec_contab_comprobante_compra) As NumeroMes, "
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    ' to_char with MONTH and no TM prefix always gives the upper-case English name, blank-padded
    ' to nine characters, so each replace finds its word. The padding stays: MAY becomes MAYO
    ' followed by six blanks.
    query += "to_char(cc.fec_contab_comprobante_compra, 'MONTH')"
    ' The replacements run innermost first. None of the Spanish results contains a later English
    ' name, so no month is replaced twice.
    query += ",'JANUARY','ENERO')"
    query += ",'FEBRUARY','FEBRERO')"
    query += ",'MARCH','MARZO')"
    query += ",'APRIL','ABRIL')"
    query += ",'MAY','MAYO')"
    query += ",'JUNE','JUNIO')"
    query += ",'JULY','JULIO')"
    query += ",'AUGUST','AGOSTO')"
    query += ",'SEPTEMBER','SEPTIEMBRE')"
    query += ",'OCTOBER','OCTUBRE')"
    query += ",'NOVEMBER','NOVIEMBRE')"
    query += ",'DECEMBER','DICIEMBRE')"
    query += "AS NombreMes "
    query += "FROM Comprobantes_Compras AS cc "
    ' The raw to_char value is grouped alongside the month number because the selected name is
    ' built from it.
    query += "GROUP BY date_part('month', cc.fec_contab_comprobante_compra), "
    query += "to_char(cc.fec_contab_comprobante_compra, 'MONTH')"
    query += "ORDER BY date_part('month', cc.fec_contab_comprobante_compra) "
    ' hago la consulta
    getMeses_Contabilizacion_Comprobantes_Compras_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Reads id_comprobante_compra from the current row of the last result held in conPostgreSQL.
  ''' </summary>
  Public Function getid_comprobante_compra() As Long
    getid_comprobante_compra = conPostgreSQL.getCampo("id_comprobante_compra")
  End Function
  ''' <summary>
  ''' Reads nro_suc_comprobante_compra from the current row, which is the column getPuntosDeCompra
  ''' selects. Call getPuntosDeCompra first, then move through the rows with primero and siguiente.
  ''' </summary>
  Public Function getnro_suc_comprobante_compra() As Integer
    getnro_suc_comprobante_compra = conPostgreSQL.getCampo("nro_suc_comprobante_compra")
  End Function
  ''' <summary>
  ''' siguiente, estaVacio, primero and CantidadRegistros pass straight through to the current
  ''' conPostgreSQL, so they describe the rows of whichever query ran last.
  ''' </summary>
  Public Function siguiente() As Boolean
    siguiente = conPostgreSQL.Siguiente
  End Function
  Public Function estaVacio() As Boolean
    estaVacio = conPostgreSQL.estaVacio
  End Function
  Public Sub primero()
    conPostgreSQL.Primero()
  End Sub
  Public Function CantidadRegistros() As Long
    CantidadRegistros = conPostgreSQL.TotalFilas
  End Function


  ''' <summary>
  ''' Lists a supplier's active credit notes that have genera_cta_cte set and whose
  ''' Notas_Creditos_Compras row has en_pago false, with the voucher total negated as Importe. The
  ''' voucher is joined to Notas_Creditos_Compras through fk_id_comprobante_nota_credito_compra, so
  ''' a credit note without such a row is not listed.
  ''' </summary>
  Public Function getNotas_Creditos_Compras_x_Proveedor_DataSet(esCtaCte As String, idProveedor As Long) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "cc.id_comprobante_compra AS ""ID"", "
    query += "cc.fec_comprobante_compra AS ""Fecha"", "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra AS ""Comprobante"", "
    query += "(SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "+ "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "+ "
    query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    query += "+ "
    query += "Coalesce( "
    query += "(SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
    query += "FROM regimenes_especiales_x_comprobantes_compras AS recc "
    query += "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra) "
    query += ", 0 ) "
    ' The whole total, special-regime charges included, is multiplied by -1: a credit note of 121
    ' returns Importe -121.
    query += ")* -1 "
    query += " AS ""Importe"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Notas_Creditos_Compras AS ncc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Condiciones_Compra AS coc, "
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.id_comprobante_compra = ncc.fk_id_comprobante_nota_credito_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.fk_id_condicion_compra = coc.id_condicion_compra "
    query += "AND cc.fk_id_proveedor = " & idProveedor & " "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND tcc.es_nc = 'true' "
    query += "AND ncc.en_pago = false "
    query += "AND cc.genera_cta_cte = True "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    query += "GROUP BY "
    query += "cc.id_comprobante_compra, "
    query += "cc.fec_comprobante_compra, "
    query += "tcc.des_tipo_comprobante_compra "
    query += "|| ' ' || "
    query += "(((repeat('0', 4 - length(text(cc.nro_suc_comprobante_compra))) || cc.nro_suc_comprobante_compra) "
    query += "|| '-') || "
    query += "repeat('0', 8 - length(text(cc.nro_comprobante_compra)))) || cc.nro_comprobante_compra "
    query += "ORDER BY cc.fec_comprobante_compra"
    ' hago la consulta
    getNotas_Creditos_Compras_x_Proveedor_DataSet = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns, as a string, the summed net of active vouchers whose voucher date (not accounting
  ''' date) falls in the given year, optionally split by the current-account flag. VAT, internal
  ''' taxes and special-regime charges are not included. With no matching vouchers the SUM row holds
  ''' NULL, and the value is read after closeConection and passed through util.obtenerNumeroNoNulo.
  ''' </summary>
  Public Function getEstadisticaSumaComprasAnuales(esCtaCte As String, ano As Integer) As String
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "AS ""Importe"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND date_part('year', cc.fec_comprobante_compra) = " & ano & " "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    ' hago la consulta
    conPostgreSQL.consultas(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
    ' devuelvo el importe
    Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
  End Function

  ''' <summary>
  ''' Returns the summed net of active vouchers dated within an optional range. With incluirIVA the
  ''' sum also adds VAT and internal taxes, but never special-regime charges. If either date is
  ''' empty there is no date limit, and every active voucher counts.
  ''' </summary>
  Public Function getEstadisticaSumaComprasDiarias(ByVal esCtaCte As String, _
                                                   ByVal incluirIVA As Boolean, _
                                                   ByVal fechaDesde As String, _
                                                   ByVal fechaHasta As String) As String
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    ' The extra terms are appended before the AS alias, so both forms of the expression are named
    ' Importe.
    If incluirIVA = True Then
      query += "+ "
      query += "SUM(icc.porc_iva_item_comprobante_compra * "
      query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
      query += "+ "
      query += "(cc.porc_desc_comprobante_compra * "
      query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
      query += "/ 100) ) "
      query += "/ 100) "
      query += "+ "
      query += "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
    End If
    query += "AS ""Importe"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query += "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If
    ' hago la consulta
    conPostgreSQL.consultas(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
    ' devuelvo el importe
    Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
  End Function

  ''' <summary>
  ''' Returns the summed VAT of active vouchers dated within an optional range, applying each item's
  ''' rate to its adjusted net. It is the VAT part that getEstadisticaSumaComprasDiarias adds when
  ''' incluirIVA is True, without the internal taxes.
  ''' </summary>
  Public Function getEstadisticaSumaIVAComprasDiarias(ByVal esCtaCte As String, _
                                                      ByVal fechaDesde As String, _
                                                      ByVal fechaHasta As String) As String
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "SUM(icc.porc_iva_item_comprobante_compra * "
    query += "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) ) "
    query += "/ 100) "
    query += "AS ""Importe"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    If fechaDesde <> "" And fechaHasta <> "" Then
      fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
      fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
      query += "AND (cc.fec_comprobante_compra BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
    End If
    ' hago la consulta
    conPostgreSQL.consultas(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
    ' devuelvo el importe
    Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
  End Function

  ''' <summary>
  ''' Returns one row per month of the given year that has active vouchers, with month number,
  ''' Spanish month name and summed net. Months without purchases are absent rather than zero. It
  ''' groups by voucher date, whereas getMeses_Contabilizacion_Comprobantes_Compras_DataSet uses the
  ''' accounting date.
  ''' </summary>
  Public Function getEstadisticaComprasAnualesAgrupadasPorMes(esCtaCte As String, ano As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    query += "date_part('month', cc.fec_comprobante_compra) as numeromes, "
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "to_char(cc.fec_comprobante_compra, 'MONTH') "
    query += ",'JANUARY','ENERO')"
    query += ",'FEBRUARY','FEBRERO')"
    query += ",'MARCH','MARZO')"
    query += ",'APRIL','ABRIL')"
    query += ",'MAY','MAYO')"
    query += ",'JUNE','JUNIO')"
    query += ",'JULY','JULIO')"
    query += ",'AUGUST','AGOSTO')"
    query += ",'SEPTEMBER','SEPTIEMBRE')"
    query += ",'OCTOBER','OCTUBRE')"
    query += ",'NOVEMBER','NOVIEMBRE')"
    query += ",'DECEMBER','DICIEMBRE')"
    query += " as ""Mes"", "
    query += "SUM((((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) )) "
    query += "AS ""Importe"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND date_part('year', cc.fec_comprobante_compra) = " & ano & " "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    ' The month-name expression is repeated verbatim in GROUP BY, together with the month number
    ' used for ordering. The SELECT copy and this copy must change together.
    query += "GROUP BY "
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "replace("
    query += "to_char(cc.fec_comprobante_compra, 'MONTH') "
    query += ",'JANUARY','ENERO')"
    query += ",'FEBRUARY','FEBRERO')"
    query += ",'MARCH','MARZO')"
    query += ",'APRIL','ABRIL')"
    query += ",'MAY','MAYO')"
    query += ",'JUNE','JUNIO')"
    query += ",'JULY','JULIO')"
    query += ",'AUGUST','AGOSTO')"
    query += ",'SEPTEMBER','SEPTIEMBRE')"
    query += ",'OCTOBER','OCTUBRE')"
    query += ",'NOVEMBER','NOVIEMBRE')"
    query += ",'DECEMBER','DICIEMBRE'), "
    query += "date_part('month', cc.fec_comprobante_compra) "
    query += "ORDER BY "
    query += "date_part('month', cc.fec_comprobante_compra) "
    ' hago la consulta
    getEstadisticaComprasAnualesAgrupadasPorMes = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

  ''' <summary>
  ''' Returns one row per year from anoDesde to anoHasta inclusive that has active vouchers, with
  ''' summed net; years with no purchases are absent. If anoDesde is greater than anoHasta, nothing
  ''' matches.
  ''' </summary>
  Public Function getEstadisticaHistoricoCompras(esCtaCte As String, anoDesde As Integer, anoHasta As Integer) As DataSet
    ' realizo la conexion
    conPostgreSQL = New clsConectarPostgreSQL
    conPostgreSQL.openConection("")
    ' armo la consulta
    query = "SELECT "
    ' The first column has no alias, so PostgreSQL names it date_part; it is the numeric year used
    ' for ordering. Año is the same year as text with a blank on each side, so year Y comes back
    ' as ' Y '.
    query += "date_part('year', cc.fec_comprobante_compra),  "
    query += "' ' || date_part('year', cc.fec_comprobante_compra) || ' ' as ""Año"", "
    query += "SUM((((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "+ "
    query += "(cc.porc_desc_comprobante_compra * "
    query += "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
    query += "/ 100) )) "
    query += "AS ""Importe"" "
    query += "FROM Comprobantes_Compras AS cc, "
    query += "Tipos_Comprobantes_Compras AS tcc, "
    query += "Proveedores AS p,"
    query += "Items_Comprobantes_Compras AS icc "
    query += "WHERE cc.fk_id_tipo_comprobante_compra = tcc.id_tipo_comprobante_compra "
    query += "AND cc.fk_id_proveedor = p.id_proveedor "
    query += "AND icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
    query += "AND cc.estado_comprobante_compra = 'activo' "
    query += "AND (date_part('year', cc.fec_comprobante_compra) >= " & anoDesde & " "
    query += "AND date_part('year', cc.fec_comprobante_compra) <= " & anoHasta & ") "
    If esCtaCte <> "" Then
      query += "AND tcc.es_ctacte = " & CBool(esCtaCte) & " "
    End If
    query += "GROUP BY "
    query += "date_part('year', cc.fec_comprobante_compra), "
    query += "' ' || date_part('year', cc.fec_comprobante_compra) || ' ' "
    query += "ORDER BY "
    query += "date_part('year', cc.fec_comprobante_compra) "
    ' hago la consulta
    getEstadisticaHistoricoCompras = conPostgreSQL.consultas_DataSet(query)
    ' cierro la conexion
    conPostgreSQL.closeConection()
  End Function

End Class
