' Builds and runs two PostgreSQL report queries over sales vouchers, and each returns a DataSet
' with one row per voucher. Both methods put a new connection in the shared conPostgreSQL field
' and assemble SQL text in the query field. The text is a fixed select list plus WHERE conditions
' added only for filters that carry a non-empty or non-zero value. Each then runs it through
' consultas_DataSet and closes the connection in a Finally block. The first method adds gross
' total, net, commission percentage and computed commission for vouchers with a non-zero
' commission percentage, taking the seller from the voucher. The second returns net, client,
' seller and zone, taking the seller from the client record.
Imports ClasesConexionGestionIntegral

Partial Public Class clsComprobantes_Ventas
    'para las consultas

#Region "METODOS"
    ''' <summary>
    ''' Obtiene las comisiones de los comprobantes de ventas filtrados por diferentes criterios
    ''' </summary>
    ''' <param name="FiltroCliente">Filtro con razon social o nombre de fantasia del cliente porque esCtaCte puede ser "", false o true</param>
    ''' <returns>DataSet</returns>
    ''' <revision>14/06/2013</revision>
    Public Function getComprobantes_Ventas_Comisiones_DataSet(ByVal esCtaCte As String, _
                                                              ByVal comisonaPorBruto As Boolean, _
                                                              Optional ByVal fechaDesde As String = "", _
                                                              Optional ByVal fechaHasta As String = "", _
                                                              Optional ByVal strTiposFechas As String = "", _
                                                              Optional ByVal FiltroNroComprobanteVenta As String = "", _
                                                              Optional ByVal FiltroCliente As String = "", _
                                                              Optional ByVal MostrarSoloAnulados As Boolean = False, _
                                                              Optional ByVal idTipoComprobante As Long = 0, _
                                                              Optional ByVal strComprobanteSINO As String = "", _
                                                              Optional ByVal nroSuc As Long = 0, _
                                                              Optional ByVal idZona As Long = 0, _
                                                              Optional ByVal idDeposito As Long = 0, _
                                                              Optional ByVal idUsuario As Long = 0, _
                                                              Optional ByVal idVendedor As Long = 0) As DataSet

        ' A fresh connection object replaces whatever conPostgreSQL held, so calls must not
        ' overlap on the same instance, or one call's Finally could close another's connection. It
        ' is opened before the Try, so a failure to open skips the Finally close.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Query building, CDate parsing and execution all run inside the Try, so the Finally
        ' closes the connection whether the method returns or throws.
        Try

        'armo la consulta
        query = "SELECT "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        ' Builds the voucher label from the type description, a space, the branch number
        ' left-padded with zeros to 4 digits, a dash and the voucher number padded to 8. For
        ' example, type FA, branch 3 and number 1234 give 'FA 0003-00001234'. A number already
        ' longer than its width makes repeat get a negative count, which PostgreSQL returns as
        ' empty, so that number appears unpadded.
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        ' Net per item is quantity times unit net, plus the item percentage applied to that
        ' product, plus the voucher-level percentage applied on top, summed over all items.
        ' Example: quantity 2, unit 100 and item percentage -10 give 200 + (-10 * 200 / 100) =
        ' 180. A voucher percentage of 5 then gives 180 + 5 * 180 / 100 = 189. Because the
        ' percentages are added, only a negative value lowers the amount.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "+ "
        ' IVA is each item's percentage applied to the same per-item amount after both
        ' percentages, summed over the items; continuing the example, 21 percent of 189 adds
        ' 39.69.
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += "+ "
        ' Internal taxes are stored per unit, so they are multiplied by quantity and summed; 2
        ' units at 2 add 4.
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query += "+ "
        ' Perceptions come from a correlated subquery outside any SUM, so they are added once per
        ' voucher rather than once per item row. COALESCE turns a voucher with no perception rows
        ' into 0 instead of making the whole Total NULL. With a perception of 10 the example Total
        ' is 189 + 39.69 + 4 + 10 = 242.69.
        query += "Coalesce( "
        query += "(SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += ", 0 ) "
        query += " AS ""Total"", "
        ' This repeats the net expression from the first term of Total as its own column. Any
        ' change to the formula has to be made in every copy, including both commission branches
        ' below.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "As ""Neto"","

        query += "cv.porcentaje_comision AS ""% Comisión"", "

        ' comisonaPorBruto chooses the commission base: True applies the percentage to the whole
        ' Total expression (net, IVA, internal taxes and perceptions), and False applies it to the
        ' net only. With a 5 percent commission the example yields 242.69 * 0.05 = 12.1345 in the
        ' first case or 189 * 0.05 = 9.45 in the second.
        If comisonaPorBruto Then
            ' The leading parenthesis wraps the full Total, so the multiplication by the
            ' commission percentage applies to the whole sum and not just to the perception term.
            query += "(SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "+ "
            query += "(cv.porc_desc_comprobante_venta * "
            query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "/ 100) ) "
            query += "+ "
            query += "SUM(icv.porc_iva_item_comprobante_venta * "
            query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "+ "
            query += "(cv.porc_desc_comprobante_venta * "
            query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "/ 100) ) "
            query += "/ 100) "
            query += "+ "
            query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
            query += "+ "
            query += "Coalesce( "
            query += "(SELECT SUM(pcv.imp_percepcion) "
            query += "FROM percepciones_x_comprobantes_ventas AS pcv "
            query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
            query += ", 0 )) "
            query += "* (cv.porcentaje_comision / 100) "
        Else
            query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "+ "
            query += "(cv.porc_desc_comprobante_venta * "
            query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query += "/ 100) ) "
            query += "* (cv.porcentaje_comision / 100) "
        End If

        query += " As ""Comisión"", "
        query += "o.des_operario AS ""Vendedor"" "
        ' Tables are listed with commas and joined through the WHERE equalities, so these act as
        ' inner joins. A voucher lacking a matching seller, deposit, type, client or sale
        ' condition, or having no items, is left out of the report.
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Operarios AS o, "
        query += "Productos_Depositos AS pd, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c, "
        query += "Condiciones_Venta AS cov, "
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        ' The seller comes from the voucher's own fk_id_vendedor, and the idVendedor filter below
        ' uses the same column.
        query += "AND cv.fk_id_vendedor = o.id_operario "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        ' Vouchers with a zero commission percentage are excluded here, so this report never lists
        ' them even when every other filter is empty.
        query += "AND cv.porcentaje_comision <> 0 "
        ' esCtaCte is a three-state string: empty adds no condition, and otherwise CBool converts
        ' it. The resulting Boolean is concatenated as True or False, which PostgreSQL reads as a
        ' boolean literal. A value CBool cannot convert throws before the query runs.
        If esCtaCte <> "" Then 'si esta tildado el checkbox de cuentas corrientes
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' Every numeric id filter treats 0 as not set; non-zero values are concatenated straight
        ' into the SQL as numbers.
        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If
        If idDeposito <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If
        ' idUsuario matches cv.fk_id_operario, which is a different column from the fk_id_vendedor
        ' used by idVendedor.
        If idUsuario <> 0 Then
            query += "AND cv.fk_id_operario = " & idUsuario & " "
        End If
        If idVendedor <> 0 Then
            query += "AND cv.fk_id_vendedor = " & idVendedor & " "
        End If
        ' The type filter needs both arguments: strComprobanteSINO "SI" keeps only that type and
        ' "NO" excludes it. Any other text, including empty, adds no condition even when the id is
        ' non-zero.
        If idTipoComprobante <> 0 Then 'fk_id_tipo_comprobante_venta
            Select Case strComprobanteSINO
                Case "SI"
                    query += "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query += "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If
        If nroSuc <> 0 Then 'nro_suc_comprobante_venta
            query += "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If
        ' True limits the result to vouchers whose state is exactly 'anulado'. False does not
        ' exclude them; it just adds no state condition.
        If MostrarSoloAnulados = True Then
            query += "AND cv.estado_comprobante_venta = 'anulado' "
        End If
        ' Single quotes are doubled so the text stays inside the SQL literal. The value is wrapped
        ' in % for a case-insensitive substring match on either the business name or the trade
        ' name. A % or _ typed by the user still acts as an ILIKE wildcard.
        If FiltroCliente <> "" Then
            FiltroCliente = "%" & FiltroCliente.Replace("'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        ' A voucher number that util.esNumero rejects is ignored rather than raising an error, so
        ' the query then runs with no number filter.
        If FiltroNroComprobanteVenta <> "" Then
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If
        ' Dates are filtered only when both bounds are given; either one alone is dropped. CDate
        ' parses with the current culture and throws on text it cannot read. The bounds are
        ' widened to the first and last second of their days, so BETWEEN covers both whole days.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' An empty strTiposFechas falls back to the voucher date. A non-empty value that
            ' matches no Case leaves the dates unfiltered.
            If strTiposFechas <> "" Then
                Select Case strTiposFechas
                    Case "COMPROBANTE" 'por fecha del comprobante
                        query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    Case "CONTABILIZACION" 'por fecha de contabilizacion
                        query += "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    Case "VENCIMIENTO" 'por fecha de vencimiento
                        query += "AND (cv.fec_venc_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                End Select
            Else
                query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End If
        End If
        ' Grouping by the voucher id collapses its item rows into one row per voucher while the
        ' SUMs add up the items. The Comprobante expression is repeated here in the same form so
        ' the database accepts the selected label as a grouped column. Changing only one of the
        ' two copies makes the query fail.
        query += "GROUP BY "
        query += "cv.id_comprobante_venta, "
        query += "cv.fec_comprobante_venta, "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(Text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query += "c.raz_soc_cliente, "
        query += "c.doc_cliente, "
        query += "upper(cv.estado_comprobante_venta), "
        query += "cov.des_condicion_venta, "
        query += "cv.nro_remito_comprobante_venta, "
        query += "pd.des_producto_deposito, "
        query += "cv.orden_compra_comprobante_venta, "
        query += "cv.obs_comprobante_venta, "
        query += "cv.porc_desc_comprobante_venta, "
        query += "cv.fec_contab_comprobante_venta, "
        query += "cv.fec_venc_comprobante_venta, "
        query += "o.des_operario "
        ' Rows come out in ascending voucher date, and vouchers on the same date have no further
        ' ordering.
        query += "ORDER BY cv.fec_comprobante_venta"

        ' The query runs while the connection is still open, and the Finally closes it once
        ' consultas_DataSet has produced the DataSet.
        Dim dSet As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function 'getComprobantes_Ventas_Comisiones_DataSet

    ''' <summary>
    ''' Obtiene los Comprobantes_Ventas filtrados por diferentes criterios
    ''' </summary>
    ''' <param name="FiltroCliente">Filtro con razon social o nombre de fantasia del cliente porque esCtaCte puede ser "", false o true</param>
    ''' <returns>DataSet</returns>
    ''' <revision>14/06/2013</revision>
    Public Function getComprobantes_Ventas_Por_Vendedor_DataSet(ByVal esCtaCte As String, _
                                                              Optional ByVal fechaDesde As String = "", _
                                                              Optional ByVal fechaHasta As String = "", _
                                                              Optional ByVal strTiposFechas As String = "", _
                                                              Optional ByVal FiltroNroComprobanteVenta As String = "", _
                                                              Optional ByVal FiltroCliente As String = "", _
                                                              Optional ByVal MostrarSoloAnulados As Boolean = False, _
                                                              Optional ByVal idTipoComprobante As Long = 0, _
                                                              Optional ByVal strComprobanteSINO As String = "", _
                                                              Optional ByVal nroSuc As Long = 0, _
                                                              Optional ByVal idZona As Long = 0, _
                                                              Optional ByVal idDeposito As Long = 0, _
                                                              Optional ByVal idUsuario As Long = 0, _
                                                              Optional ByVal idVendedor As Long = 0) As DataSet

        ' Connection handling matches the commission report: the shared field is replaced, the
        ' connection is opened before the Try, and it is closed in the Finally.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        'armo la consulta
        query = "SELECT "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        ' Net uses the same per-item formula as the commission report. No IVA, internal taxes,
        ' perceptions or commission are computed in this report.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "As ""Neto"","
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "o.des_operario AS ""Vendedor"", "
        query += "cz.des_cliente_zona AS ""Zona"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Operarios AS o, "
        query += "Productos_Depositos AS pd, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c, "
        ' Clientes_Zonas is inner-joined, so vouchers whose client has no matching zone row are
        ' dropped. There is no zero-commission condition, so vouchers are listed whatever their
        ' commission percentage.
        query += "Clientes_Zonas AS cz, "
        query += "Condiciones_Venta AS cov, "
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        ' Here the seller is the operario assigned to the client, not the one on the voucher, so
        ' both the Vendedor column and the idVendedor filter follow the client record.
        query += "AND c.fk_id_operario = o.id_operario "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        If esCtaCte <> "" Then 'si esta tildado el checkbox de cuentas corrientes
            query += "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If idZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & idZona & " "
        End If
        If idDeposito <> 0 Then
            query += "AND cv.fk_id_producto_deposito = " & idDeposito & " "
        End If
        If idUsuario <> 0 Then
            query += "AND cv.fk_id_operario = " & idUsuario & " "
        End If
        ' This matches c.fk_id_operario, consistent with the join above, while idUsuario still
        ' filters the voucher's own fk_id_operario.
        If idVendedor <> 0 Then
            query += "AND c.fk_id_operario = " & idVendedor & " "
        End If
        If idTipoComprobante <> 0 Then 'fk_id_tipo_comprobante_venta
            Select Case strComprobanteSINO
                Case "SI"
                    query += "AND cv.fk_id_tipo_comprobante_venta = " & idTipoComprobante & " "
                Case "NO"
                    query += "AND cv.fk_id_tipo_comprobante_venta <> " & idTipoComprobante & " "
            End Select
        End If
        If nroSuc <> 0 Then 'nro_suc_comprobante_venta
            query += "AND cv.nro_suc_comprobante_venta = " & nroSuc & " "
        End If
        If MostrarSoloAnulados = True Then
            query += "AND cv.estado_comprobante_venta = 'anulado' "
        End If
        If FiltroCliente <> "" Then
            FiltroCliente = "%" & FiltroCliente.Replace("'", "''") & "%"
            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "
        End If
        If FiltroNroComprobanteVenta <> "" Then
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query += "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            If strTiposFechas <> "" Then
                Select Case strTiposFechas
                    Case "COMPROBANTE" 'por fecha del comprobante
                        query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    Case "CONTABILIZACION" 'por fecha de contabilizacion
                        query += "AND (cv.fec_contab_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                    Case "VENCIMIENTO" 'por fecha de vencimiento
                        query += "AND (cv.fec_venc_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                End Select
            Else
                query += "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End If
        End If
        ' The grouping is the same as in the commission report plus cz.des_cliente_zona, which
        ' must be grouped because Zona is selected without an aggregate.
        query += "GROUP BY "
        query += "cv.id_comprobante_venta, "
        query += "cv.fec_comprobante_venta, "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(Text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query += "c.raz_soc_cliente, "
        query += "c.doc_cliente, "
        query += "upper(cv.estado_comprobante_venta), "
        query += "cov.des_condicion_venta, "
        query += "cv.nro_remito_comprobante_venta, "
        query += "pd.des_producto_deposito, "
        query += "cv.orden_compra_comprobante_venta, "
        query += "cv.obs_comprobante_venta, "
        query += "cv.porc_desc_comprobante_venta, "
        query += "cv.fec_contab_comprobante_venta, "
        query += "cv.fec_venc_comprobante_venta, "
        query += "cz.des_cliente_zona, "
        query += "o.des_operario "
        ' Rows are ordered by voucher date only; the SQL does not group or sort them by seller.
        query += "ORDER BY cv.fec_comprobante_venta"

        Dim dSet As DataSet = conPostgreSQL.consultas_DataSet(query)

        Return dSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function 'getComprobantes_Ventas_Por_Vendedor_DataSet

#End Region

End Class
