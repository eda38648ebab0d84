' Builds and runs two PostgreSQL reports over active sales vouchers and returns each as a DataSet.
' The first gives one row per voucher with net, VAT and standard cost; the second gives totals
' grouped by a chosen client location field. Both methods put a new connection in conPostgreSQL,
' build the SQL in query, pass it to consultas_DataSet and close the connection in Finally, so
' each call overwrites both values. Each method joins vouchers to their items through WHERE
' equalities, so rows repeat per item until GROUP BY folds them back, and only vouchers with at
' least one item appear. Each optional filter is appended only when its argument differs from its
' empty or zero default.
Imports ClasesConexionGestionIntegral

Partial Public Class clsComprobantes_Ventas

#Region "GraficosInformesLibroIVA"

    ''' <summary>
    ''' Returns one row per active voucher with its net, VAT and standard cost summed over its
    ''' items, ordered by voucher date. Left at their defaults, the optional arguments add no
    ''' filter.
    ''' </summary>
    Public Function getComprobantes_Ventas_Utilidad_Bruta_DataSet(ByVal esCtaCte As String, _
                                                                  Optional ByVal fechaDesde As String = "", _
                                                                  Optional ByVal fechaHasta As String = "", _
                                                                  Optional ByVal FiltroNroComprobanteVenta As String = "", _
                                                                  Optional ByVal FiltroCliente As String = "", _
                                                                  Optional ByVal idTipoComprobante As Long = 0, _
                                                                  Optional ByVal strComprobanteSINO As String = "", _
                                                                  Optional ByVal nroSuc As Long = 0, _
                                                                  Optional ByVal idZona As Long = 0, _
                                                                  Optional ByVal idDeposito As Long = 0, _
                                                                  Optional ByVal idTipoCliente As Long = 0, _
                                                                  Optional ByVal idCuenta As Long = 0) As DataSet
        Dim DataSet As DataSet
        '
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection()
        ' The connection is opened before Try, and the Finally closes it whether the SQL build, a
        ' CBool or CDate conversion, or the query itself throws. An exception still reaches the
        ' caller.
        Try
        '
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        ' Pads the branch to 4 digits and the number to 8. Branch 3 and number 152 give the type
        ' description, a space and "0003-00000152".
        query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "c.raz_soc_cliente AS ""Cliente"", "
        query &= "c.doc_cliente AS ""CUIT"", "
        '
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        ' Neto sums each item's quantity times unit net, adjusted by the item percentage and then
        ' by the voucher percentage. Both percentages are added, so a negative value lowers the
        ' amount. Example: 2 × 100 = 200, an item percentage of -10 gives 180, and a voucher
        ' percentage of 5 gives 189.
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Neto"","
        ' I.V.A. applies each item's own VAT percentage to that same adjusted amount. With 21 on
        ' the 189 above, that is 39.69, so mixed rates on one voucher are handled line by line.
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Total is 0.0 in every row; the query does not add Neto and I.V.A. here.
        query &= "0.0 AS ""Total"" , "

        ' Costo Estándar is quantity times item cost times the item's currency factor. For
        ' example, 2 × 50 × 1 = 100.
        query &= "SUM(icv.can_item_comprobante_venta * icv.costo_item_comprobante_venta * icv.imp_moneda_costo_item_comprobante_venta) AS ""Costo Estándar"", "
        ' Ultima Compra and Utilidad are also 0.0 in every row; the query computes no purchase
        ' price or margin.
        query &= "0.0 AS ""Ultima Compra"" , "
        query &= "0.0 AS ""Utilidad"" , "

        query &= "cv.porc_desc_comprobante_venta AS ""% Desc./Rec."", "
        ' Because only 'activo' vouchers pass the filter further down, this column always reads
        ' ACTIVO.
        query &= "upper(cv.estado_comprobante_venta) AS ""Estado"", "
        query &= "cov.des_condicion_venta AS ""Condición"", "
        query &= "cv.nro_remito_comprobante_venta AS ""Remito"", "
        query &= "cv.orden_compra_comprobante_venta AS ""Orden Compra"", "
        query &= "cv.obs_comprobante_venta AS ""Observaciones"", "
        query &= "pd.des_producto_deposito AS ""Depósito"", "

        query &= "cv.fec_contab_comprobante_venta AS ""Contabilización"", "
        query &= "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        query &= "tcv.es_ctacte AS ""EsCTACTE"", "
        query &= "o.des_operario AS ""Usuario"" "
        ' Comma joins with equalities in WHERE act as inner joins. A voucher missing its operator,
        ' deposit, type, client, sale condition or items drops out of the report.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Operarios AS o, "
        query &= "Productos_Depositos AS pd, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_operario = o.id_operario "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        ' This join yields one row per item. The GROUP BY later collapses the rows to one per
        ' voucher, and the SUMs add up its items.
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        If esCtaCte <> "" Then
            ' CBool turns the text into True or False, which PostgreSQL reads as a boolean. Text
            ' that cannot be converted throws before any query runs.
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idZona <> 0 Then
            query &= "AND c.fk_id_cliente_zona = " & idZona & " "
        End If
        If idTipoCliente <> 0 Then
            query &= "AND c.fk_id_cliente_tipo = " & idTipoCliente & " "
        End If
        If idCuenta <> 0 Then
            ' This filter acts on items, not vouchers. A voucher then shows Neto, I.V.A. and cost
            ' only for its items charged to that account.
            query &= "AND icv.fk_id_cuenta_imputacion_item_venta = " & idCuenta & " "
        End If
        If idDeposito <> 0 Then
            query &= "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If
        ' The type filter needs both a non-zero id and "SI" or "NO". Any other strComprobanteSINO
        ' value, including the empty default, adds no type condition.
        If idTipoComprobante <> 0 Then
            'strComprobanteSINO = "SI" entonces trae el tipo de comprobante, "NO" entonces lo excluye
            Select Case (strComprobanteSINO)
                Case "SI"
                    query &= "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query &= "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If
        If nroSuc <> 0 Then
            query &= "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If
        ' Vouchers in any other state are always excluded, whatever the arguments.
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        '
        If FiltroCliente <> "" Then
            ' Doubling single quotes keeps the text inside the SQL literal. The % wildcards make
            ' ILIKE a case-insensitive match anywhere in the business name or the trade name.
            FiltroCliente = "%" & FiltroCliente.Replace("'", "''") & "%"
            query &= "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query &= "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        '
        If FiltroNroComprobanteVenta <> "" Then
            ' A non-numeric voucher number is ignored silently rather than raising an error, and
            ' the report is then not filtered by number.
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query &= "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If
        '
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Both bounds are needed; with only one given, no date filter applies. CDate parses
            ' with the current culture, and the times stretch the range over the whole first and
            ' last day of the voucher date.
            fechaDesde = CDate(fechaDesde).ToString("yyyy-MM-dd") & " 00:00:00"
            fechaHasta = CDate(fechaHasta).ToString("yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Every non-aggregated column of the SELECT must appear here. The Comprobante expression
        ' is repeated exactly, so a change to it above needs the same change here.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
        query &= "(((repeat('0', 4 - length(Text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query &= "c.raz_soc_cliente, "
        query &= "c.doc_cliente, "
        query &= "upper(cv.estado_comprobante_venta), "
        query &= "cov.des_condicion_venta, "
        query &= "cv.nro_remito_comprobante_venta, "
        query &= "pd.des_producto_deposito, "
        query &= "cv.orden_compra_comprobante_venta, "
        query &= "cv.obs_comprobante_venta, "
        query &= "cv.porc_desc_comprobante_venta, "
        query &= "cv.fec_contab_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "tcv.es_ctacte, "
        query &= "o.des_operario "
        ' Vouchers with the same date have no further ordering.
        query &= "ORDER BY cv.fec_comprobante_venta"
        '
        DataSet = conPostgreSQL.consultas_DataSet(query)
        '
        Finally
            ' Runs even when an exception is thrown, so a failed build or query does not leave the
            ' connection open.
            conPostgreSQL.closeConection()
        End Try
        '
        Return DataSet
    End Function
    ''' <summary>
    ''' Returns active sales totals grouped by LOCALIDAD, CODIGO POSTAL, PROVINCIA or BARRIO. When
    ''' discriminarSitIVA is set, each group is also split by client VAT status and voucher type.
    ''' </summary>
    Public Function getComprobantes_Ventas_Agrupadas_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroAgrupadoPor As String = "", Optional ByVal FiltroTexto As String = "", Optional ByVal discriminarSitIVA As Boolean = False, Optional ByVal IDClienteTipo As Long = 0, Optional ByVal Mes As Integer = 0, Optional ByVal Anio As Integer = 0) As DataSet
        Dim DataSet As DataSet
        '
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection()
        Try
        '
        query = "SELECT "
        ' The grouping key chosen here is chosen again, by the same comparisons, for the text
        ' filter, GROUP BY and ORDER BY. A new key has to be added in all four places.
        Select Case True
            Case (FiltroAgrupadoPor = "LOCALIDAD")
                query &= "c.loc_cliente AS ""Localidad"", "
            Case (FiltroAgrupadoPor = "CODIGO POSTAL")
                query &= "c.cp_cliente AS ""Código Postal"", "
            Case (FiltroAgrupadoPor = "PROVINCIA")
                query &= "prov.des_provincia AS ""Provincia"", "
            Case (FiltroAgrupadoPor = "BARRIO")
                query &= "c.barrio_cliente AS ""Barrio"", "
            Case Else
        End Select
        ' These two columns must match the tipos_iva table and the join condition added below, and
        ' the extra GROUP BY and ORDER BY terms, which are all tied to the same flag.
        If discriminarSitIVA = True Then
            query &= "ti.des_tipo_iva AS ""Sit.IVA"", "
            query &= "tcv.des_tipo_comprobante_venta AS ""Tipo"", "
        End If
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "As ""Neto"","
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100)  as ""I.V.A."", "
        ' Imp. Int. is quantity times the item's internal tax amount. No discount percentage is
        ' applied to it.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) as ""Imp. Int."", "
        query &= "Coalesce( "
        ' The subquery adds up all perceptions of the voucher. The CASE keeps that amount only on
        ' the item with the lowest id, so it counts once per voucher. Example: a voucher with 3
        ' items and 30 in perceptions adds 30, not 90. Coalesce turns "no perceptions" into 0.
        query &= "SUM((SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= "), 0 ) "
        query &= "AS ""Percepciones"", "
        ' Total is Neto plus I.V.A. plus Imp. Int. plus Percepciones, each rebuilt with the same
        ' expression as its own column, so a change to one formula must be copied here.
        query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "+ "
        query &= "SUM(icv.porc_iva_item_comprobante_venta * "
        query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "+ "
        query &= "(cv.porc_desc_comprobante_venta * "
        query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query &= "/ 100) ) "
        query &= "/ 100) "
        query &= "+ "
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= "+ "
        query &= "Coalesce( "
        query &= "SUM((SELECT SUM(pcv.imp_percepcion) "
        query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
        query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query &= "), 0 ) "
        query &= " AS ""Total"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        ' The province comes through the voucher's own fk_id_provincia, not through the client, so
        ' PROVINCIA groups by the province recorded on each voucher.
        query &= "Provincias AS prov, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        If discriminarSitIVA = True Then
            ' tipos_iva is joined only when VAT status is shown. Its condition is added further
            ' down under the same flag.
            query &= "tipos_iva AS ti, "
        End If
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_provincia = prov.id_provincia "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If discriminarSitIVA = True Then
            query &= "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        End If
        If IDClienteTipo <> 0 Then
            query &= "AND c.fk_id_cliente_tipo = " & IDClienteTipo & " "
        End If
        '
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = CDate(fechaDesde).ToString("yyyy-MM-dd") & " 00:00:00"
            fechaHasta = CDate(fechaHasta).ToString("yyyy-MM-dd") & " 23:59:59"
            ' This report filters on the accounting date, while the per-voucher report filters on
            ' the voucher date.
            query &= "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        If Mes <> 0 And Anio <> 0 Then
            ' Month and year are applied only when both are non-zero. They can be combined with
            ' the date range, and then both conditions must hold.
            query &= "AND date_part('month'::text, cv.fec_contab_comprobante_venta) = " & Mes & " "
            query &= "AND date_part('year'::text, cv.fec_contab_comprobante_venta) = " & Anio & " "
        End If
        '
        If FiltroTexto <> "" Then
            FiltroTexto = "%" & FiltroTexto.Replace("'", "''") & "%"
            ' The search text is matched against the chosen grouping field only. With an unknown
            ' grouping value, the text adds no condition.
            Select Case True
                Case (FiltroAgrupadoPor = "LOCALIDAD")
                    query &= "AND (c.loc_cliente ILIKE '" & FiltroTexto & "') "
                Case (FiltroAgrupadoPor = "CODIGO POSTAL")
                    query &= "AND (c.cp_cliente ILIKE '" & FiltroTexto & "') "
                Case (FiltroAgrupadoPor = "PROVINCIA")
                    query &= "AND (prov.des_provincia ILIKE '" & FiltroTexto & "') "
                Case (FiltroAgrupadoPor = "BARRIO")
                    query &= "AND (c.barrio_cliente ILIKE '" & FiltroTexto & "') "
                Case Else
            End Select
        End If
        ' The key here has to match the one in the SELECT, or PostgreSQL rejects the
        ' non-aggregated column.
        query &= "GROUP BY "
        Select Case True
            Case (FiltroAgrupadoPor = "LOCALIDAD")
                query &= "c.loc_cliente "
            Case (FiltroAgrupadoPor = "CODIGO POSTAL")
                query &= "c.cp_cliente "
            Case (FiltroAgrupadoPor = "PROVINCIA")
                query &= "prov.des_provincia "
            Case (FiltroAgrupadoPor = "BARRIO")
                query &= "c.barrio_cliente "
            Case Else
        End Select
        If discriminarSitIVA = True Then
            query &= ", ti.des_tipo_iva  "
            query &= ", tcv.des_tipo_comprobante_venta "
        End If
        ' With VAT status shown, rows sort by key, then VAT status, then voucher type. Otherwise
        ' they sort by amount, largest first.
        query &= "ORDER BY "
        If discriminarSitIVA = True Then
            Select Case True
                Case (FiltroAgrupadoPor = "LOCALIDAD")
                    query &= "c.loc_cliente "
                Case (FiltroAgrupadoPor = "CODIGO POSTAL")
                    query &= "c.cp_cliente "
                Case (FiltroAgrupadoPor = "PROVINCIA")
                    query &= "prov.des_provincia "
                Case (FiltroAgrupadoPor = "BARRIO")
                    query &= "c.barrio_cliente "
                Case Else
            End Select
            If discriminarSitIVA = True Then
                query &= ", ti.des_tipo_iva  "
                query &= ", tcv.des_tipo_comprobante_venta "
            End If
        Else
            ' This sort amount is Neto plus I.V.A. plus Imp. Int. It leaves out Percepciones, so
            ' it can differ from the Total column.
            query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "+ "
            query &= "(cv.porc_desc_comprobante_venta * "
            query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "/ 100) ) "
            query &= "+ "
            query &= "SUM(icv.porc_iva_item_comprobante_venta * "
            query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "+ "
            query &= "(cv.porc_desc_comprobante_venta * "
            query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "/ 100) ) "
            query &= "/ 100) "
            query &= "+ "
            query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
            query &= "DESC "
        End If
        '
        DataSet = conPostgreSQL.consultas_DataSet(query)
        '
        Finally
            ' Closes the connection opened for this call, on success or failure.
            conPostgreSQL.closeConection()
        End Try
        '
        Return DataSet
    End Function

#End Region

End Class
