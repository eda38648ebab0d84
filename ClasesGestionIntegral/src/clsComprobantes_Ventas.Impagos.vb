' Builds PostgreSQL queries over sales vouchers, their items, perceptions and receipts, and
' returns either a DataSet or a single Double. Most methods compute a voucher's balance with the
' same expression: item net with item-level and voucher-level percentage adjustments, plus IVA on
' that adjusted net, plus quantity times internal tax, plus perceptions, minus amounts applied by
' receipts. Each method creates a new clsConectarPostgreSQL, opens it and rebuilds the shared
' query string from scratch. It then runs the query either through consultas_DataSet or through
' consultas followed by estaVacio and getCampo, and closes the connection. Because conPostgreSQL
' and query are shared by every method, overlapping calls on one instance would overwrite each
' other.
Partial Public Class clsComprobantes_Ventas
    
    ''' <summary>
    ''' Returns one row per active, non-credit-note voucher of the client that generates current
    ''' account, with its balance. esCtaCte, the voucher number filter and the date range are each
    ''' optional, and an empty string skips that filter.
    ''' </summary>
    Public Function getComprobantes_Ventas_Impagos_DataSet(ByVal esCtaCte As String, ByVal idCliente As Long, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNroComprobanteVenta As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "tcv.des_tipo_comprobante_venta || ' ' || "
        query &= "cv.nro_suc_comprobante_venta || '-' || "
        query &= "cv.nro_comprobante_venta AS ""Comprobante"", "
        ' Per item, the base is can * neto. The item percentage p is added as p% of that base, and
        ' the voucher percentage d is then added as d% of the result. Example: can 2, neto 100, p
        ' -10, d -5 gives 200, then 180, then 171.
        query &= "Coalesce( "
            query &= "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "+ "
            query &= "(cv.porc_desc_comprobante_venta * "
            query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "/ 100) ) "
            query &= "+ "
            ' IVA is porc_iva% of the same adjusted amount per item. Continuing the example with
            ' 21, this adds 35.91. Summing per item lets items with different IVA rates add up
            ' correctly.
            query &= "SUM(icv.porc_iva_item_comprobante_venta * "
            query &= "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "+ "
            query &= "(cv.porc_desc_comprobante_venta * "
            query &= "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
            query &= "/ 100) ) "
            query &= "/ 100) "
            query &= "+ "
        ' Internal taxes are quantity times a per-unit amount, with no discount or IVA applied.
        ' With 3 per unit and 2 units this adds 6, so the item-based part of the example totals
        ' 212.91. Coalesce turns a NULL aggregate into 0.
        query &= "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query &= ",0) "
        query &= "+ "
        query &= "Coalesce( "
            ' The correlated subquery runs once per grouped voucher, so perceptions are not
            ' multiplied by the item count the join produces. Vouchers without perceptions add 0
            ' through Coalesce.
            query &= "(SELECT SUM(pcv.imp_percepcion) "
            query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
            query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " - "
        query &= "Coalesce( "
        ' Receipt allocations to this voucher are subtracted. With perceptions of 10 and receipts
        ' of 50, the example Saldo is 212.91 + 10 - 50 = 172.91. No HAVING clause restricts Saldo,
        ' so fully paid vouchers still appear with 0.
        query &= "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta)"
        query &= ",0) "
        query &= "AS ""Saldo"", "
        ' Recibo and Incluir are constants, so every returned row starts with 0.0 and False in
        ' those columns.
        query &= "0.0 AS ""Recibo"", "
        query &= "False AS ""Incluir"" "
        ' These are implicit inner joins. A voucher with no item rows, or with no matching client,
        ' voucher type or sale condition row, produces no row at all.
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        ' The three flags keep active vouchers whose type is not a credit note and that are marked
        ' as generating current account.
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.es_nc = 'false' "
        query &= "AND cv.genera_cta_cte = True "
        ' idCliente is a Long, so only its digits are concatenated into the SQL.
        query &= "AND c.id_cliente = " & idCliente & " "
        ' CBool accepts "True"/"False" or a numeric string, where any non-zero value becomes True.
        ' Any other non-empty text throws InvalidCastException before the query runs.
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        If FiltroNroComprobanteVenta <> "" Then
            ' If util.esNumero rejects the text, the number filter is silently dropped rather than
            ' causing an error.
            If util.esNumero(FiltroNroComprobanteVenta) Then
                query &= "AND (cv.nro_comprobante_venta = " & FiltroNroComprobanteVenta & ") "
            End If
        End If
        ' The range applies only when both ends are given. CDate parses each end with the current
        ' culture. Padding the ends to 00:00:00 and 23:59:59 makes BETWEEN include both whole days
        ' for timestamp columns.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (cv.fec_comprobante_venta BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' Every non-aggregated expression in the select list is grouped, so the SUMs collapse the
        ' joined item rows into one row per voucher.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta || ' ' || "
        query &= "cv.nro_suc_comprobante_venta || '-' || "
        query &= "cv.nro_comprobante_venta "
        query &= "ORDER BY cv.fec_comprobante_venta "
        ' The connection is opened before Try, so Finally closes it only once opening has
        ' succeeded, including when the query throws.
        getComprobantes_Ventas_Impagos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function
    
    ''' <summary>
    ''' Same balance rows as the previous method, plus the due date and a zero-padded voucher
    ''' number. There is no esCtaCte filter, and fechaVenc is required: CDate throws on empty or
    ''' unparseable text.
    ''' </summary>
    Public Function getComprobantes_Ventas_Impagos_Vencidos_DataSet(ByVal idCliente As Long, ByVal fechaVenc As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
            ' The sucursal is left-padded to 4 digits and the number to 8, so sucursal 7 and
            ' number 1234 give "0007-00001234" after the type description.
            query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "Coalesce( "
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
        query &= ",0) "
        query &= "+ "
        query &= "Coalesce( "
            query &= "(SELECT SUM(pcv.imp_percepcion) "
            query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
            query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta)"
        query &= ",0) "
        query &= "AS ""Saldo"", "
        query &= "0.0 AS ""Recibo"", "
        query &= "False AS ""Incluir"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.es_nc = 'false' "
        query &= "AND c.id_cliente = " & idCliente & " "
        query &= "AND cv.genera_cta_cte = True "
        ' The cutoff is midnight at the start of the given day and the comparison is strict. Only
        ' vouchers issued before that day match, and the issue date is tested, not fec_venc.
        fechaVenc = Format(CDate(fechaVenc), "yyyy-MM-dd") & " 00:00:00"
        query &= "AND (cv.fec_comprobante_venta < '" & fechaVenc & "') "
        ' The padded voucher expression is repeated verbatim here so that it matches the select
        ' list for grouping.
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
            query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta "
        query &= "ORDER BY cv.fec_comprobante_venta"
        getComprobantes_Ventas_Impagos_Vencidos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Variant of the previous method that adds the optional esCtaCte filter and lets strTipoFecha
    ''' choose which date is compared with the cutoff.
    ''' </summary>
    Public Function getComprobantes_Ventas_Impagos_Vencidos_por_Cliente_DataSet(ByVal esCtaCte As String, ByVal idCliente As Long, ByVal fechaVenc As String, ByVal strTipoFecha As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try
        query = "SELECT "
        query &= "cv.id_comprobante_venta AS ""ID"", "
        query &= "cv.fec_comprobante_venta AS ""Fecha"", "
        query &= "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
            query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query &= "Coalesce( "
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
        query &= ",0) "
        query &= "+ "
        query &= "Coalesce( "
            query &= "(SELECT SUM(pcv.imp_percepcion) "
            query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
            query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " - "
        query &= "Coalesce( "
        query &= "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta)"
        query &= ",0) "
        query &= "AS ""Saldo"", "
        query &= "0.0 AS ""Recibo"", "
        query &= "False AS ""Incluir"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.es_nc = 'false' "
        query &= "AND c.id_cliente = " & idCliente & " "
        query &= "AND cv.genera_cta_cte = True "
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If
        ' The cutoff is midnight at the start of fechaVenc, and it is used with a strict
        ' less-than, so the given day itself is excluded.
        fechaVenc = Format(CDate(fechaVenc), "yyyy-MM-dd") & " 00:00:00"
        ' "VENCIMIENTO" compares the due date. "COMPROBANTE" and any other value, including an
        ' empty one, compare the issue date.
        Select Case strTipoFecha
            Case "COMPROBANTE"
                query &= "AND (cv.fec_comprobante_venta < '" & fechaVenc & "') "
            Case "VENCIMIENTO"
                query &= "AND (cv.fec_venc_comprobante_venta < '" & fechaVenc & "') "
            Case Else
                query &= "AND (cv.fec_comprobante_venta < '" & fechaVenc & "') "
        End Select
        query &= "GROUP BY "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta "
        query &= "|| ' ' || "
            query &= "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta "
        query &= "ORDER BY cv.fec_comprobante_venta"
        getComprobantes_Ventas_Impagos_Vencidos_por_Cliente_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Returns the client's total outstanding balance over active, non-credit-note vouchers due
    ''' before the end of the given day. Unlike the DataSet methods, it does not test
    ''' genera_cta_cte.
    ''' </summary>
    Public Function traerImporteVencidoComprobantes_Ventas_x_Cliente_HastaFecha(ByVal idCliente As Long, ByVal fecha As String) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Try
        ' The inner query yields one balance per voucher, with the same formula as above, and the
        ' outer SUM adds those balances. Summing in one query would repeat each voucher's
        ' perception and receipt subqueries once per item row.
        query = "SELECT SUM(saldos.""Total"") AS ""Total"" FROM (SELECT "
        query &= "Coalesce( "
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
        query &= ",0) "
        query &= "+ "
        query &= "Coalesce( "
            query &= "(SELECT SUM(pcv.imp_percepcion) "
            query &= "FROM percepciones_x_comprobantes_ventas AS pcv "
            query &= "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query &= ", 0 ) "
        query &= " - "
        query &= "( "
        query &= "Coalesce( "
        query &= "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.fk_id_comprobante_venta = cv.id_comprobante_venta)"
        query &= ",0) "
        query &= ") "
        query &= "AS ""Total"" "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.es_nc = 'false' "
        query &= "AND c.id_cliente = " & idCliente & " "
        ' Padding to 23:59:59 with a strict less-than includes due dates up to the last second of
        ' that day.
        fecha = Format(CDate(fecha), "yyyy-MM-dd") & " 23:59:59"
        query &= "AND (cv.fec_venc_comprobante_venta < '" & fecha & "' ) "
        query &= "GROUP BY cv.id_comprobante_venta) AS saldos "
        ' An outer SUM over no inner rows still returns one row, with a NULL Total. That NULL goes
        ' through util.obtenerNumeroNoNulo, and the Else branch handles estaVacio reporting no
        ' row.
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerImporteVencidoComprobantes_Ventas_x_Cliente_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Total"))
        Else
            traerImporteVencidoComprobantes_Ventas_x_Cliente_HastaFecha = 0
        End If
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per IVA rate and rate code for a single voucher, with the taxable net and
    ''' the IVA amount for each.
    ''' </summary>
    Public Function getAlicuotasIVA_x_ComprobanteVenta_DataSet(ByVal idCV As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT icv.fk_id_comprobante_venta AS ""ID"", "
        query &= "icv.porc_iva_item_comprobante_venta AS ""Alicuota"", "
        query &= "ai.cod_alicuota_iva AS ""Código"", "
        ' abs ignores the sign of the quantity, so a line with can -2 and neto 100 contributes 200
        ' to Neto. The ::double precision casts make every division floating point. With no
        ' adjustments and a 21 rate, that line adds 42 to ImporteIVA.
        query &= "SUM(abs(icv.can_item_comprobante_venta) * (icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * icv.imp_neto_item_comprobante_venta / 100::double precision) + abs(icv.can_item_comprobante_venta) * (icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * icv.imp_neto_item_comprobante_venta / 100::double precision) * cv.porc_desc_comprobante_venta / 100::double precision) AS ""Neto"", "
        query &= "SUM((abs(icv.can_item_comprobante_venta) * (icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * icv.imp_neto_item_comprobante_venta / 100::double precision) + abs(icv.can_item_comprobante_venta) * (icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * icv.imp_neto_item_comprobante_venta / 100::double precision) * cv.porc_desc_comprobante_venta / 100::double precision) * icv.porc_iva_item_comprobante_venta / 100::double precision) AS ""ImporteIVA"" "
        query &= "FROM items_comprobantes_ventas icv, "
        query &= "comprobantes_ventas cv, "
        query &= "alicuotas_iva ai "
        query &= "WHERE icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.fk_id_alicuota_iva = ai.id_alicuota_iva "
        query &= "and icv.fk_id_comprobante_venta = " & idCV & " "
        ' Items whose alicuota code is '1' or '2' are left out of the breakdown.
        query &= "AND (ai.cod_alicuota_iva <> '1' and ai.cod_alicuota_iva <> '2') "
        ' Items that share a rate and code are added together, so each pair appears once, ordered
        ' by rate.
        query &= "GROUP BY icv.porc_iva_item_comprobante_venta, "
        query &= "ai.cod_alicuota_iva, "
        query &= "icv.fk_id_comprobante_venta "
        query &= "ORDER BY icv.porc_iva_item_comprobante_venta "
        getAlicuotasIVA_x_ComprobanteVenta_DataSet = conPostgreSQL.consultas_DataSet(query)
        ' This method has no Try/Finally, so the close runs only when the query returns normally.
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns one row per tributo used by the voucher's items, with the sum of quantity times the
    ''' item's internal tax amount. Only items that reference an existing tributo are included.
    ''' </summary>
    Public Function getTributos_x_ComprobanteVenta_DataSet(ByVal idCV As Long) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT t.id_tributo AS ""ID"", "
        query &= "tt.cod_tributo_tipo AS ""Código"", "
        query &= "tt.des_tributo_tipo AS ""Tipo"", "
        query &= "t.des_tributo As ""Tributo"", "
        query &= "SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)  AS ""Importe"" "
        query &= "FROM tributos As t, "
        query &= "tributos_tipos As tt, "
        query &= "items_comprobantes_ventas As icv, "
        query &= "comprobantes_ventas cv "
        query &= "WHERE t.fk_id_tributo_tipo = tt.id_tributo_tipo "
        ' The join on fk_id_tributo leaves out items that have no tributo.
        query &= "AND icv.fk_id_tributo = t.id_tributo "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND icv.fk_id_comprobante_venta = " & idCV & " "
        query &= "GROUP BY t.id_tributo, "
        query &= "tt.cod_tributo_tipo, "
        query &= "tt.des_tributo_tipo, "
        query &= "t.des_tributo "
        ' Rows are ordered by tributo type code, not by id.
        query &= "ORDER BY tt.cod_tributo_tipo "
        getTributos_x_ComprobanteVenta_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the net sales for one month of one year, filtered by accounting date: items after
    ''' item and voucher percentage adjustments, without IVA, internal taxes or perceptions. It
    ''' applies no client, credit-note or current-account filter, and esCtaCte optionally restricts
    ''' voucher types.
    ''' </summary>
    Public Function getImporte_ComprobantesVentasPorMes(ByVal esCtaCte As String, ByVal intMes As Integer, ByVal intAnio As Integer) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        ' The adjustment arithmetic is the same as in the balance queries. Without GROUP BY this
        ' single aggregate returns one row, which is NULL when nothing matches.
        query &= "SUM(icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100 + (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta + icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) / 100) * cv.porc_desc_comprobante_venta / 100) AS ""Neto"" "
        query &= "FROM comprobantes_ventas cv, "
        query &= "tipos_comprobantes_ventas tcv, "
        query &= "items_comprobantes_ventas icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.id_comprobante_venta = icv.fk_id_comprobante_venta "
        ' date_part pulls the month and year out of the accounting date, so intMes is expected in
        ' the range 1 to 12.
        query &= "AND date_part('month', cv.fec_contab_comprobante_venta) = " & intMes & " "
        query &= "AND date_part('year', cv.fec_contab_comprobante_venta) = " & intAnio & " "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        If esCtaCte <> "" Then
            query &= "AND tcv.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' The single aggregate row is read through getCampo and passed through
        ' util.obtenerNumeroNoNulo, and the fallback is 0 when estaVacio reports no row.
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            getImporte_ComprobantesVentasPorMes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("NEto"))
        Else
            getImporte_ComprobantesVentasPorMes = 0.0#
        End If
        conPostgreSQL.closeConection()

    End Function

End Class
