Public Class clsRecibos
#Region "Atributos"
    ''' <summary>
    ''' Scratch buffer for the SQL text, shared by every method. Each query method starts it with a
    ''' plain assignment (query = ...) before appending with +=, so text left over from an earlier
    ''' call never leaks into the next statement. A new method must keep that first plain assignment
    ''' rather than appending to the old text.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Helper instance used for two jobs here. util.obtenerNumeroNoNulo wraps the Importe value
    ''' read back by the single-amount methods, and util.esNumero decides whether a receipt-number
    ''' filter is added at all.
    ''' </summary>
    Dim util As New clsUtilidades
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Returns the largest id_recibo in Recibos, read back through getCampo under the alias
    ''' idRecibo and typed as String. MAX over an empty table still yields one row, with NULL in
    ''' idRecibo.
    ''' </summary>
    Public Function MaximoValor() As String

        ' A new connection object replaces the shared conPostgreSQL reference on every call. After
        ' this method, the cursor getters at the end of the class read this result and not the one
        ' from any earlier query.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()
        ' The alias idRecibo is the name later passed to getCampo. Renaming one without the other
        ' breaks the lookup.
        query = "SELECT MAX(id_recibo) AS idRecibo FROM Recibos"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idRecibo")

    End Function

    ''' <summary>
    ''' Returns one Double: the sum of the rebuilt receipt totals for every receipt that passes the
    ''' optional filters. idCliente 0 means all clients, an empty esCtaCte means both kinds of
    ''' receipt type, and an empty fechaHasta means no date limit. The two flag parameters are
    ''' strings compared with the exact text "True". Any other value, including the default empty
    ''' string, leaves the flag off, so credit notes stay included and linked receipts are not
    ''' excluded.
    ''' </summary>
    Public Function traerImporteRecibos_x_Cliente_HastaFecha(ByVal idCliente As Long, ByVal esCtaCte As String, Optional fechaHasta As String = "", Optional strSoloRecibosSinEnlazar As String = "", Optional strNoIncluirNCEnImporteFinal As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        ' The outer SUM adds up one per-receipt total across every row the FROM/WHERE below
        ' produces. With no GROUP BY it always returns a single row, which holds NULL when no
        ' receipt matches.
        query = "SELECT SUM("
        
        ' Each payment type is a correlated scalar subquery on r.id_recibo. When a receipt has no
        ' rows of that type the subquery is NULL, and NULL plus any number is NULL. Without this
        ' Coalesce to 0, a receipt paid only in cash would contribute nothing to the total.
        query += "Coalesce("
        ' Cash rows are weighted by imp_equivalente_peso before summing. Two rows, 100 at factor 1
        ' and 50 at factor 3, add 100 + 150 = 250 to the receipt.
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        ' Other payment methods are summed as stored, with no weighting, and are reached through
        ' the Otro_Medio_De_Pago_en_Recibos link table.
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        ' Bank account movements linked to this receipt are added at face value.
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        ' Cheques are reached through Cheques_en_Recibos. The join is not de-duplicated, so a
        ' cheque listed twice in the link table for the same receipt is summed twice.
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        ' Credit card movements are linked through Movimientos_tarjeta_credito_en_Recibos and
        ' added at face value.
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        ' ABS is applied to the summed retentions, not to each row, so this term is never
        ' negative. Rows of -30 and +10 sum to -20 and contribute +20; rows of -30 and -10
        ' contribute +40.
        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        ' Credit notes linked to the receipt are added unless the caller passes exactly "True".
        ' The amount is imp_comprobante_venta taken from notas_creditos_ventas_en_recibos itself,
        ' with no join to the sales document.
        If strNoIncluirNCEnImporteFinal <> "True" Then

            query += " + "

            query += "Coalesce("
            query += "(SELECT "
            query += "SUM(ncvr.imp_comprobante_venta) "
            query += "From notas_creditos_ventas_en_recibos As ncvr "
            query += "Where ncvr.fk_id_recibo = r.id_recibo) "
            query += ",0) "

        End If

        ' Closes the outer SUM( opened at the start. The optional credit-note block sits inside
        ' it, so this parenthesis must come after that block whether or not the block was
        ' appended.
        query += ")"

        ' Quoted so PostgreSQL keeps the name as Importe instead of folding it to lowercase, which
        ' matches the name later passed to getCampo.
        query += " As ""Importe"" "

        ' Comma joins act as inner joins through the WHERE predicates. A receipt counts only if
        ' its client row and its receipt-type row both exist, and the receipt type is what carries
        ' the es_ctacte flag.
        query += "FROM Recibos AS r, "
        query += "tipos_recibos AS tr, "
        query += "Clientes AS c "

        ' These two conditions are the join predicates. Every optional filter that follows begins
        ' with AND and ends with a space, so the pieces concatenate into valid SQL in any
        ' combination.
        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' Zero skips the client filter, so the sum covers every client's receipts.
        If idCliente <> 0 Then
            query += "AND c.id_cliente = " & idCliente & " "
        End If

        ' CBool turns "True" or "False" into a Boolean, and concatenating it writes True or False
        ' into the SQL, which PostgreSQL reads as a boolean literal. A non-empty string that CBool
        ' cannot convert raises InvalidCastException before any SQL runs.
        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'si está activada la opción para que traiga solo los recibos que no están enlazados a ningún otro comproabnte o ajsute de cta cte.
        'esto sirve para el saldo inicial.
        If strSoloRecibosSinEnlazar = "True" Then

            ' Drops any receipt that appears in either link table, meaning one already applied in
            ' any amount to a sales document or a current-account adjustment. A partly applied
            ' receipt is dropped entirely; its remainder is not counted.
            query += "AND r.id_recibo NOT IN "
            query += "(SELECT rcv.fk_id_recibo FROM recibos_en_comprobantes_ventas AS rcv) "

            query += "AND r.id_recibo NOT IN "
            query += "(SELECT raccc.fk_id_recibo FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc) "

        End If

        If fechaHasta <> "" Then

            ' CDate parses the caller's string with the current culture, then Format rewrites it
            ' as yyyy-MM-dd so PostgreSQL reads it without ambiguity. A string the current culture
            ' cannot parse throws InvalidCastException here.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"

            ' The bound is the very start of fechaHasta and the comparison is <=. Receipts
            ' timestamped later on that same day therefore do not pass.
            query += "AND (r.fec_recibo <= '" & fechaHasta & "') "

        End If

        ' consultas runs the statement; the result is then read through estaVacio and getCampo on
        ' the same connection object.
        conPostgreSQL.consultas(query)

        ' Assigning to the function name sets the return value. The 0.0 branch covers a result
        ' with no rows; a row holding NULL goes through util.obtenerNumeroNoNulo instead.
        If Not conPostgreSQL.estaVacio Then
            traerImporteRecibos_x_Cliente_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteRecibos_x_Cliente_HastaFecha = 0.0
        End If

        ' The connection is closed after the value has been read, and the function returns what
        ' was assigned above.
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Uses the same per-receipt total as traerImporteRecibos_x_Cliente_HastaFecha, summed for one
    ''' client over one calendar month. Here credit notes are always added, the client filter is
    ''' unconditional, and strSoloRecibosSinEnlazar is the only flag.
    ''' </summary>
    Public Function traerImporteRecibos_x_Cliente_PorMes(ByVal idCliente As Long, ByVal esCtaCte As String, ByVal Mes As Integer, ByVal Anio As Integer, Optional ByVal strSoloRecibosSinEnlazar As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        ' The outer SUM collapses every receipt of that client and month into one value, and
        ' yields one NULL row when none match.
        query = "SELECT SUM("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        ' The credit-note term is appended unconditionally because this signature has no
        ' strNoIncluirNCEnImporteFinal flag.
        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += ")"

        query += " As ""Importe"" "

        query += "FROM Recibos AS r, "
        query += "tipos_recibos AS tr, "
        query += "Clientes AS c "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' This filter is always applied, so idCliente 0 has no "all clients" meaning here.
        query += "AND c.id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'si está activada la opción para que traiga solo los recibos que no están enlazados a ningún otro comproabnte o ajsute de cta cte.
        'esto sirve para el saldo inicial.
        If strSoloRecibosSinEnlazar = "True" Then

            query += "AND r.id_recibo NOT IN "
            query += "(SELECT rcv.fk_id_recibo FROM recibos_en_comprobantes_ventas AS rcv) "

            query += "AND r.id_recibo NOT IN "
            query += "(SELECT raccc.fk_id_recibo FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc) "

        End If

        ' date_part pulls year and month out of fec_recibo, and both must equal the arguments. Mes
        ' 3 with Anio Y covers every timestamp in the third month of year Y, including the last
        ' second of its last day. A Mes outside 1 to 12 matches nothing.
        query += "AND date_part('year', r.fec_recibo) = " & Anio & " "
        query += "AND date_part('month', r.fec_recibo) = " & Mes & " "

        conPostgreSQL.consultas(query)

        ' An empty result gives 0.0; otherwise the Importe column passes through
        ' util.obtenerNumeroNoNulo.
        If Not conPostgreSQL.estaVacio Then
            traerImporteRecibos_x_Cliente_PorMes = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteRecibos_x_Cliente_PorMes = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists one client's receipts after fechaDesde, one row per receipt, ordered by date. Each row
    ''' has the ID, the date, a formatted entry number, the client name, the rebuilt total and the
    ''' observations. The total can leave out linked credit notes, and the optional flag keeps only
    ''' receipts not yet applied to any sales document or adjustment.
    ''' </summary>
    Public Function getRecibos_x_idCliente_DesdeFecha_DataSet(ByVal idCliente As Long, ByVal fechaDesde As String, ByVal esCtaCte As String, Optional ByVal strSoloRecibosSinEnlazar As String = "", Optional ByVal strNoIncluirNCEnImporteFinal As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        ' Left-pads the branch to 4 digits and the number to 8, after the receipt type description
        ' and a space. Branch 3 and number 125 give '0003-00000125'. repeat with a count of zero
        ' or less returns an empty string, so a branch of 12345 is written unpadded as '12345'.
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-' ||"
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo) "
        query += "AS ""Entrada"", "
        ' The client name comes through the Clientes join, so only receipts whose client row
        ' exists are listed.
        query += "c.raz_soc_cliente AS ""Cliente"", "

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        ' Card movements are added after retentions here, unlike the single-amount methods; the
        ' order of the added terms does not change the sum.
        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        ' Same exact-"True" rule as in traerImporteRecibos_x_Cliente_HastaFecha: any other value
        ' keeps credit notes in Importe.
        If strNoIncluirNCEnImporteFinal <> "True" Then

            query += " + "

            query += "Coalesce("
            query += "(SELECT "
            query += "SUM(ncvr.imp_comprobante_venta) "
            query += "From notas_creditos_ventas_en_recibos As ncvr "
            query += "Where ncvr.fk_id_recibo = r.id_recibo) "
            query += ",0) "

        End If

        ' Importe and Observaciones are not quoted, so PostgreSQL folds them to lowercase. The
        ' DataSet columns are therefore named importe and observaciones, while ID, Fecha, Entrada
        ' and Cliente keep their case.
        query += " As Importe, "
        query += "r.obs_recibo AS Observaciones "

        query += "FROM Recibos AS r, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' The client filter is always applied here; there is no "0 means all clients" case.
        query += "AND r.fk_id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'si está activada la opción para que traiga solo los recibos que no están enlazados a ningún otro comproabnte o ajsute de cta cte.
        'esto sirve para el saldo inicial.
        If strSoloRecibosSinEnlazar = "True" Then

            query += "AND r.id_recibo NOT IN "
            query += "(SELECT rcv.fk_id_recibo FROM recibos_en_comprobantes_ventas AS rcv) "

            query += "AND r.id_recibo NOT IN "
            query += "(SELECT raccc.fk_id_recibo FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc) "

        End If

        If fechaDesde <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"

            ' The test is strictly after the start of fechaDesde. Receipts timestamped during that
            ' day after midnight are included, and one stamped exactly at 00:00:00 is not. An
            ' empty fechaDesde lists the client's receipts from any date.
            query += "AND (r.fec_recibo > '" & fechaDesde & "') "

        End If

        ' Sorted ascending by receipt timestamp. Receipts with equal timestamps have no fixed
        ' relative order.
        query += "ORDER BY r.fec_recibo"

        ' consultas_DataSet returns the result as a DataSet. It becomes the return value before
        ' the connection is closed.
        getRecibos_x_idCliente_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists a client's receipts after fechaDesde that still have an unapplied remainder. For each
    ''' receipt, Importe = (cash + other + bank + cheques + retentions + cards + linked credit
    ''' notes) minus (amounts applied to current-account adjustments + amounts applied to sales
    ''' documents). The same expression is rebuilt in the WHERE clause so that only receipts whose
    ''' remainder is above Global_dblRedondeo come back.
    ''' </summary>
    Public Function getSaldosRecibos_x_idCliente_DesdeFecha_DataSet(ByVal idCliente As Long, ByVal fechaDesde As String, ByVal esCtaCte As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        ' Tipo, Sucursal and Número return the raw type description, branch and number next to the
        ' padded Entrada, so callers can use the parts without parsing the text.
        query += "tr.des_tipo_recibo AS ""Tipo"", "
        query += "r.nro_suc_recibo AS ""Sucursal"", "
        query += "r.nro_recibo AS ""Número"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-' || "
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo) "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "

        ' Outer parenthesis of Importe. The first inner group adds everything received and the
        ' group after the minus is what has been applied. Received 1000, with 600 applied to
        ' adjustments and 350 to sales documents, leaves Importe at 50.
        query += "("

        'los cheques que entraron la sumamos.
        query += "("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += ")"

        'Los ajustes y comprobantes de venta que hemos tomado de este recibo lo restamos
        query += " - "

        ' Applied amounts come from the link tables' own imp_recibo_en_... columns, not from the
        ' linked documents' totals. Each is wrapped in Coalesce, so a receipt with no links
        ' subtracts 0.
        query += "("

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += ")"

        query += ")"

        query += " AS ""Importe"", "

        query += "r.obs_recibo AS ""Observaciones"" "

        query += "FROM Recibos AS r, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        query += "AND r.fk_id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' PostgreSQL does not let WHERE refer to the Importe alias of the select list, so the
        ' whole remainder expression is rebuilt here. Any change to the select-list formula has to
        ' be repeated in this copy, or the filter and the displayed Importe will disagree.
        query += "AND (("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0) "
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += ")"

        'Los ajustes y comprobantes de venta que hemos tomado de este recibo lo restamos
        query += " - "

        query += "("

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += ")"

        query += ")"

        ' Global_dblRedondeo is formatted with InvariantCulture so the SQL always gets a dot as
        ' decimal separator. Under a culture with a decimal comma, 0.01 would otherwise be written
        ' 0,01, which PostgreSQL does not read as one number. The test is strictly greater, so a
        ' remainder equal to the threshold is excluded.
        query += "> " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "

        ' The date bound follows the remainder test and uses the same start-of-day, strictly-after
        ' rule as getRecibos_x_idCliente_DesdeFecha_DataSet.
        If fechaDesde <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"

            query += "AND (r.fec_recibo > '" & fechaDesde & "') "

        End If

        query += "ORDER BY r.fec_recibo"

        getSaldosRecibos_x_idCliente_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns the same columns as getSaldosRecibos_x_idCliente_DesdeFecha_DataSet, minus Tipo,
    ''' Sucursal and Número. It computes the credit-note part from the item lines of the sales
    ''' documents linked as credit notes and subtracts it. No remainder threshold is applied, so
    ''' receipts with a zero or negative remainder are listed too.
    ''' </summary>
    Public Function getSaldosRecibos_x_idClienteOLD_DesdeFecha_DataSet(ByVal idCliente As Long, ByVal fechaDesde As String, ByVal esCtaCte As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-' || "
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo) "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "


        ' Importe keeps the balance shape: received total in the first group, applied amounts
        ' subtracted in the second.
        query += "("

        'los cheques que entraron la sumamos.
        query += "("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        ' Opens the credit-note block. The subquery below totals the linked sales documents, and
        ' the closing ') * -1' flips its sign so that amount lowers the received total instead of
        ' raising it.
        query += "("

        'Traemos todos los comprobantes de venta que traiga asociada una NC Paga.
        query += "(SELECT "
        ' For each item, the base is quantity × net price plus porc_desc_item percent of that
        ' product. Quantity 2, net 100 and item percent -10 give 200 + (-10 × 200)/100 = 180. The
        ' same SUM then adds porc_desc_comprobante_venta percent of the base; with a document
        ' percent of 0 the example stays at 180.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "

        query += "+ "

        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "

        query += "/ 100) ) "

        query += "+ "

        ' Tax is porc_iva_item percent of the same adjusted amount, summed over the items. At 10
        ' percent the example item adds 18, reaching 198 so far.
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "

        query += "+ "

        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "

        query += "/ 100) ) "

        query += "/ 100) "

        query += "+ "

        ' Adds quantity × imp_int_item for each item. With imp_int 0 the example stays at 198.
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "

        query += "+ "

        ' Perceptions are stored per document, so their total is multiplied by 1 only on the item
        ' with the smallest id in that document and by 0 on the rest. A document with three items
        ' and perceptions of 30 contributes 30 once, not 90. Coalesce turns a document without
        ' perceptions into 0.
        query += "Coalesce( "
        query += "SUM((SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        ' The CASE compares each item's id with the MIN over Items_Comprobantes_Ventas for the
        ' same document, which marks exactly one item per document when item ids are unique.
        query += "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query += "), 0 ) "

        query += "FROM "
        query += "Comprobantes_ventas AS cv, "
        query += "Items_Comprobantes_ventas AS icv, "
        query += "Notas_Creditos_Ventas_en_Recibos AS ncvr "

        ' ncvr ties the sales documents to this receipt and icv brings in their items. A linked
        ' document with no item rows produces no rows and adds nothing; the example document ends
        ' up in Importe as -198.
        query += "WHERE ncvr.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND ncvr.fk_id_recibo = r.id_recibo) "

        ' With no credit-note links the inner sums are NULL, so the product stays NULL, and the
        ' Coalesce closed below turns it into 0.
        query += ") * -1 "

        query += ",0)" 'fin coalesce

        query += ")"

        'Los ajustes y comprobantes de venta que hemos tomado de este recibo lo restamos
        query += " - "

        ' The applied amounts are subtracted exactly as in the current balance method, from the
        ' adjustment and sales-document link tables.
        query += "("

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += ")"

        query += ")"

        query += " AS ""Importe"", "

        query += "r.obs_recibo AS ""Observaciones"" "

        query += "FROM Recibos AS r, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        query += "AND r.fk_id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Only this date lower bound and the optional current-account filter restrict the rows;
        ' fechaDesde follows the strictly-after-midnight rule.
        If fechaDesde <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"

            query += "AND (r.fec_recibo > '" & fechaDesde & "') "

        End If

        query += "ORDER BY r.fec_recibo"

        getSaldosRecibos_x_idClienteOLD_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Receipt browser query returning one row per receipt. Columns: a selection column, the
    ''' unpadded entry number, the total, the amount imputed to sales documents and adjustments, a
    ''' Saldo column, amounts on imputation accounts, and descriptive columns including operario and
    ''' the anulado flag. Every filter is optional, and each zero or empty argument removes its
    ''' condition.
    ''' </summary>
    Public Function getRecibos_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNroRecibo As String = "", Optional ByVal FiltroCliente As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal nroSuc As Long = 0, Optional ByVal IDCliente As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        ' Constant False column named Selec.; the query never sets it, it only gives each row a
        ' boolean column in the DataSet.
        query += "False AS ""Selec."", "
        query += "r.fec_recibo AS ""Fecha"", "
        ' The entry text here is not padded: branch 3 and number 125 give the type description, a
        ' space and '3-125'. PostgreSQL's || converts the numeric columns to text for the
        ' concatenation.
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "r.nro_suc_recibo "
        query += "|| '-' ||"
        query += "r.nro_recibo "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "


        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        ' With FiltroIDCaja set, each payment subquery sums only link rows whose fk_id_caja
        ' matches, so Importe becomes the part of the receipt booked to that caja. Receipts with
        ' nothing in that caja still appear, with a reduced or zero Importe.
        If FiltroIDCaja <> 0 Then
            query += "AND empr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query += "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        If FiltroIDCaja <> 0 Then
            query += "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        If FiltroIDCaja <> 0 Then
            query += "AND corr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        If FiltroIDCaja <> 0 Then
            query += "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        ' The credit-note term has no fk_id_caja condition in this method. Linked credit notes are
        ' counted in full even when FiltroIDCaja narrows the other terms.
        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        ' Importe closes here. The following columns are separate expressions and do not feed into
        ' it.
        query += " As ""Importe"", "

        ' Imputado adds the amounts this receipt has applied to sales documents and to
        ' current-account adjustments, both from the link tables. Without a caja filter, Importe
        ' minus Imputado equals the SinImputar value of getRecibosConSaldo_x_Cliente_DataSet.
        query += "Coalesce( "
        query += "(SELECT SUM(rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM recibos_en_comprobantes_ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ", 0 ) "

        query += "+ "

        query += "Coalesce( "
        query += "(SELECT SUM(raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM recibos_en_ajustes_cuenta_corriente_clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ", 0 ) "

        query += " As ""Imputado"", "

        ' Saldo is the constant 0.0; the query does not compute it from Importe and Imputado.
        query += "0.0 As ""Saldo"", "

        ' A Cuentas sums imp_cuenta_imputacion_recibo_x_recibo for the receipt from
        ' cuentas_imputacion_recibos_x_recibos, or 0 when it has none.
        query += "Coalesce("
        query += "(SELECT SUM(cirr.imp_cuenta_imputacion_recibo_x_recibo) "
        query += "FROM cuentas_imputacion_recibos_x_recibos AS cirr "
        query += "WHERE cirr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += " AS ""A Cuentas"", "

        query += "r.obs_recibo AS ""Observaciones"", "

        query += "c.mail1_cliente AS ""Mail"", "

        query += "o.des_operario AS ""Usuario"", "

        query += "r.porcentaje_comision AS ""% Comisión"", "

        query += "r.nro_recibo_pda AS ""Recibo PDA"", "

        ' Anulado returns es_anulado as stored. The query does not filter on it, so voided
        ' receipts are listed and their amounts shown like any other.
        query += "r.es_anulado AS ""Anulado"" "

        ' Operarios is joined on the receipt's own fk_id_operario. Usuario is therefore the
        ' operario stored on the receipt, and a receipt whose operario row is absent is not
        ' listed.
        query += "FROM Recibos AS r, "
        query += "Operarios AS o, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_operario = o.id_operario "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' IDCliente narrows the list to one client; 0 disables the filter.
        If IDCliente <> 0 Then
            query += "AND r.fk_id_cliente = " & IDCliente & " "
        End If

        ' nroSuc must equal the receipt's branch number exactly; 0 disables the filter.
        If nroSuc <> 0 Then
            query += "AND r.nro_suc_recibo = " & nroSuc & " "
        End If


        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If FiltroCliente <> "" Then

            ' Single quotes are doubled so they stay inside the SQL literal, and the text is
            ' wrapped in % so it matches anywhere: ab'c becomes '%ab''c%'. ILIKE makes the match
            ' case-insensitive, against either the business name or nom_fan. Percent and
            ' underscore typed by the user are not escaped, so they act as wildcards.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"

            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "

        End If

        If FiltroNroRecibo <> "" Then
            ' A receipt number is applied only when util.esNumero accepts the text. Otherwise the
            ' filter is skipped and receipts of every number are returned.
            If util.esNumero(FiltroNroRecibo) = True Then
                query += "AND (r.nro_recibo = " & FiltroNroRecibo & ") "
            End If
        End If

        ' Both dates are required. If either one is empty, no date condition is added at all.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' The upper bound is pushed to 23:59:59 so the whole last day falls inside BETWEEN,
            ' which is inclusive at both ends.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        ' Ordered by receipt timestamp, ascending.
        query += "ORDER BY r.fec_recibo"

        getRecibos_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Lists receipts that carry a commission percentage, for a commission report. Each row holds
    ''' the collected Importe, a Neto column derived from it, the percentage, a Comisión column, the
    ''' current-account flag and the client's seller. strTiposFechas chooses whether the date range
    ''' applies to the receipt date or to fec_comision_recibo.
    ''' </summary>
    Public Function getComisionesPorCobranzas_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal strTiposFechas As String = "", Optional ByVal FiltroNroRecibo As String = "", Optional ByVal FiltroCliente As String = "", Optional ByVal FiltroIDOperario As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        ' fec_comision_recibo is returned next to the receipt date, so both dates are visible
        ' whichever one the range filter used.
        query += "r.fec_comision_recibo AS ""Imputación Comisión"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        ' Same left-padded entry as in the other listings, with the parentheses grouped
        ' differently; branch 3 and number 125 still give '0003-00000125'.
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "

        ' Importe here adds only cash, bank movements, cheques, absolute retentions and card
        ' movements. Other payment methods and credit notes are left out of the commission base.
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " As ""Importe"", "

        query += "("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += ")"

        ' The same five-term sum divided by 1.21: an Importe of 1210 gives a Neto of 1000.
        query += " / 1.21 "

        query += " As ""Neto"", "

        query += "r.porcentaje_comision AS ""% Comisión"", "

        ' Comisión is the constant 0.0. The query returns the percentage and Neto but never
        ' multiplies them.
        query += "0.0 As ""Comisión"", "

        ' EsCtaCte exposes the receipt type's flag, so rows of both kinds can be told apart when
        ' esCtaCte is empty.
        query += "tr.es_ctacte AS ""EsCtaCte"", "

        query += "o.des_operario AS ""Vendedor"" "

        query += "FROM Recibos AS r, "
        query += "Operarios AS o, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        ' The seller is the operario assigned to the client (c.fk_id_operario), not the one stored
        ' on the receipt. FiltroIDOperario filters on that same client column.
        query += "AND c.fk_id_operario = o.id_operario "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' Receipts with a zero commission percentage never appear. NULL percentages are dropped as
        ' well, because NULL <> 0 is not true.
        query += "AND r.porcentaje_comision <> 0 "


        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If FiltroIDOperario <> 0 Then
            query += "AND (c.fk_id_operario = " & FiltroIDOperario & ") "
        End If


        If FiltroCliente <> "" Then

            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"

            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "

        End If

        If FiltroNroRecibo <> "" Then
            If util.esNumero(FiltroNroRecibo) = True Then
                query += "AND (r.nro_recibo = " & FiltroNroRecibo & ") "
            End If
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then

            ' strTiposFechas picks the date column. COMPROBANTE filters fec_recibo from 00:00:00
            ' to 23:59:59; COMISION filters fec_comision_recibo on plain yyyy-MM-dd bounds. Any
            ' other value, including the default empty string, adds no date condition even when
            ' both dates are given.
            Select Case strTiposFechas

                Case "COMPROBANTE"
                    fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
                    fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

                    query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

                Case "COMISION"

                    ' These bounds carry no time part, unlike the COMPROBANTE branch. If the
                    ' column holds timestamps, PostgreSQL reads a bare date as midnight at the
                    ' start of that day.
                    fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd")
                    fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd")

                    query += "AND (r.fec_comision_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

            End Select

        End If

        ' Sorted by the formatted entry text: first by receipt type description, then by the
        ' zero-padded branch and number. These sort in numeric order as text while they fit in 4
        ' and 8 digits.
        query += "ORDER BY "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo "

        getComisionesPorCobranzas_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Cash-box view of receipts. Each payment type gets its own column (Efectivo, Otros, Transf.,
    ''' Cheques, Retenc., Tarjeta, N.C.) and their sum is Importe, all optionally limited to rows
    ''' booked to FiltroIDCaja. Further filters cover the receipt's operario, the client's seller,
    ''' client text, zone, client type, receipt type, the current-account flag and a full-day date
    ''' range. A final condition drops receipts whose filtered total is zero.
    ''' </summary>
    Public Function getRecibosCaja_DataSet(ByVal esCtaCte As String, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroIDCaja As Long = 0, Optional ByVal FiltroIDTipoRecibo As Long = 0, Optional ByVal FiltroIDCuenta As Long = 0, Optional ByVal FiltroIDZona As Long = 0, Optional ByVal FiltroIDTipoCliente As Long = 0, Optional ByVal FiltroCliente As String = "", Optional idUsuario As Long = 0, Optional ByVal idVendedor As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "False AS ""Selec."", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "r.nro_suc_recibo "
        query += "|| '-' ||"
        query += "r.nro_recibo "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "

        ' Every column subquery carries the same optional fk_id_caja condition, so the split
        ' columns and Importe always describe the same caja.
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND empr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        ' Efectivo is cash weighted by imp_equivalente_peso, filtered by caja when one is
        ' requested.
        query += "AS ""Efectivo"", "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += "AS ""Otros"", "


        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query += "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += "AS ""Transf."", "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        If FiltroIDCaja <> 0 Then
            query += "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += "AS ""Cheques"", "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        If FiltroIDCaja <> 0 Then
            query += "AND corr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"
        query += "AS ""Retenc."", "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        If FiltroIDCaja <> 0 Then
            query += "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += "AS ""Tarjeta"", "

        ' In this method credit notes also honour the caja filter, through ncvr.fk_id_caja.
        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo "
        If FiltroIDCaja <> 0 Then
            query += "AND ncvr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += ") "
        query += ",0) "
        query += "AS ""N.C."", "

        ' Importe repeats the seven column expressions because a select-list alias cannot be
        ' reused in the same select list. For each row it equals Efectivo + Otros + Transf. +
        ' Cheques + Retenc. + Tarjeta + N.C.
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND empr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query += "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        If FiltroIDCaja <> 0 Then
            query += "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        If FiltroIDCaja <> 0 Then
            query += "AND corr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        If FiltroIDCaja <> 0 Then
            query += "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo "
        If FiltroIDCaja <> 0 Then
            query += "AND ncvr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += ") "
        query += ",0) "

        query += " As ""Importe"", "

        ' IDCliente carries the receipt's fk_id_cliente into the DataSet, next to the client name.
        query += "r.fk_id_cliente AS ""IDCliente"", "

        query += "r.obs_recibo AS ""Observaciones"", "

        query += "r.nro_recibo_pda AS ""Recibo PDA"", "

        query += "o.des_operario AS ""Usuario"" "

        query += "FROM Recibos AS r, "
        query += "Operarios AS o, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_operario = o.id_operario "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' idUsuario filters on the operario recorded on the receipt; idVendedor filters on the
        ' operario assigned to the client. Both can be combined, and 0 disables each one.
        If idUsuario <> 0 Then
            query += "AND r.fk_id_operario = " & idUsuario & " "
        End If


        If idVendedor <> 0 Then
            query += "AND c.fk_id_operario = " & idVendedor & " "
        End If

        If FiltroCliente <> "" Then

            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"

            query += "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query += "or (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "

        End If
        ' Zone and client-type filters test the client's fk_id_cliente_zona and
        ' fk_id_cliente_tipo; 0 disables each.
        If FiltroIDZona <> 0 Then
            query += "AND c.fk_id_cliente_zona = " & FiltroIDZona & " "
        End If

        If FiltroIDTipoCliente <> 0 Then
            query += "AND c.fk_id_cliente_tipo = " & FiltroIDTipoCliente & " "
        End If

        ' FiltroIDTipoRecibo narrows to one receipt type. It can be combined with esCtaCte, which
        ' tests that type's flag.
        If FiltroIDTipoRecibo <> 0 Then
            query += "AND r.fk_id_tipo_recibo = " & FiltroIDTipoRecibo & " "
        End If

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Both ends are required, with the same full-day range as in getRecibos_DataSet.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        'Controlable o Rendible, no puede ser que no entre o no salga nada. Que tenga aunque sea una operación.
        query += "AND ("

        ' Start of the non-zero test, which rebuilds the seven filtered terms once more. With
        ' FiltroIDCaja 5, a receipt paid only in cash booked to caja 3 has every term at 0, so its
        ' total is 0 and it is dropped. Without a caja filter, a receipt is dropped only when all
        ' its terms add up to 0.
        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND empr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query += "AND ompr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query += "AND mcbr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        If FiltroIDCaja <> 0 Then
            query += "AND cr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        If FiltroIDCaja <> 0 Then
            query += "AND corr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        If FiltroIDCaja <> 0 Then
            query += "AND mtcr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo "
        If FiltroIDCaja <> 0 Then
            query += "AND ncvr.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query += ") "
        query += ",0) "

        query += ") "

        ' The test is <> rather than >, so receipts whose filtered total is negative are still
        ' listed.
        query += " <> 0 "

        ' Ordered by receipt date. Receipts that share a timestamp have no fixed relative order.
        query += "ORDER BY r.fec_recibo"

        getRecibosCaja_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Returns the total this client's receipts have applied to active sales documents dated up to
    ''' fechaHasta, summed from the imp_recibo_en_comprobante_venta link amounts. Sales documents
    ''' linked as a credit note to any receipt are left out.
    ''' </summary>
    Public Function traerSaldoRecibosEnlazadosComprobantes_Ventas_x_Cliente_HastaFecha(ByVal idCliente As Long, ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += " AS ""Importe"" "

        ' The join runs from each link row to its sales document and that document's type, and to
        ' its receipt and that receipt's type. That lets the query test the document's state and
        ' the receipt type's es_ctacte flag.
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Recibos_en_Comprobantes_Ventas AS rcv, Recibos AS r, Tipos_Recibos AS tr "
        query += "WHERE rcv.fk_id_comprobante_venta  = cv.id_comprobante_venta "
        query += "AND cv.fk_id_tipo_comprobante_venta  = tcv.id_tipo_comprobante_venta "
        query += "AND rcv.fk_id_recibo = r.id_recibo AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' Only documents whose estado_comprobante_venta equals 'activo' exactly are counted. The
        ' comparison in PostgreSQL is case-sensitive.
        query += "AND cv.estado_comprobante_venta = 'activo' "

        ' The client is taken from the sales document, not from the receipt.
        query += "AND cv.fk_id_cliente = " & idCliente & " "

        'Validamos también cuando no está una NC Paga asociado al recibo
        query += "AND cv.id_comprobante_venta NOT IN "
        ' Excludes a sales document linked through Notas_Creditos_Ventas_en_recibos to any receipt
        ' at all, not only to this client's receipts.
        query += "(SELECT ncvr.fk_id_comprobante_venta "
        query += "FROM Notas_Creditos_Ventas_en_recibos AS ncvr) "

        ' The es_ctacte test is on the receipt's type, reached through the link row's receipt.
        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If fechaHasta <> "" Then

            ' The date bound is on fec_comprobante_venta, the sales document's date, not the
            ' receipt's. It again uses the start of that day with <=.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"

            query += "AND (cv.fec_comprobante_venta <= '" & fechaHasta & "') "

        End If

        conPostgreSQL.consultas(query)

        ' With no matching link rows, SUM returns a single row holding NULL, which still goes
        ' through util.obtenerNumeroNoNulo. 0.0 is set directly only for an empty result.
        If Not conPostgreSQL.estaVacio Then
            traerSaldoRecibosEnlazadosComprobantes_Ventas_x_Cliente_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerSaldoRecibosEnlazadosComprobantes_Ventas_x_Cliente_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns the total this client's receipts have applied to current-account adjustments dated
    ''' up to fechaHasta, summed from the imp_recibo_en_ajuste_cuenta_corriente_cliente link
    ''' amounts.
    ''' </summary>
    Public Function traerSaldoRecibosEnlazadosAjustesCuentaCorriente_x_Cliente_HastaFecha(ByVal idCliente As Long, ByVal esCtaCte As String, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += " AS ""Importe"" "

        query += "FROM Recibos AS r, "
        query += "Tipos_Recibos AS tr, "
        query += "Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc, "

        ' Ajustes_Cuenta_Corriente_Clientes is joined only to reach
        ' fec_ajuste_cuenta_corriente_cliente for the date bound.
        query += "Ajustes_Cuenta_Corriente_Clientes AS accc   "

        query += "WHERE raccc.fk_id_recibo = r.id_recibo "
        query += "AND raccc.fk_id_ajuste_cuenta_corriente_cliente = accc.id_ajuste_cuenta_corriente_cliente "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' The client is the receipt's own fk_id_cliente, always filtered; idCliente 0 has no
        ' special meaning.
        query += "AND r.fk_id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If fechaHasta <> "" Then

            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"

            ' The date tested is the adjustment's, at the start of fechaHasta with <=, not the
            ' receipt's date.
            query += "AND (accc.fec_ajuste_cuenta_corriente_cliente <= '" & fechaHasta & "') "

        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerSaldoRecibosEnlazadosAjustesCuentaCorriente_x_Cliente_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerSaldoRecibosEnlazadosAjustesCuentaCorriente_x_Cliente_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists every receipt of the client that still has an unapplied remainder. Each row shows the
    ''' full received Importe, the amount applied to adjustments (Ajustes) and to sales documents
    ''' (CV), their sum (TotalImputado) and the remainder (SinImputar). SinImputar is also the value
    ''' tested against Global_dblRedondeo in the WHERE clause. No date filter is available.
    ''' </summary>
    Public Function getRecibosConSaldo_x_Cliente_DataSet(ByVal idCliente As Long, ByVal esCtaCte As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        ' The entry number uses the unpadded form, e.g. '3-125' after the type description.
        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "r.nro_suc_recibo "
        query += "|| '-' ||"
        query += "r.nro_recibo "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        ' Importe here is the gross received amount including linked credit notes, before anything
        ' applied is subtracted.
        query += " As ""Importe"", "

        'Los ajustes y comprobantes de venta que hemos tomado de este recibo lo restamos
        query += "Coalesce("
        ' Ajustes and CV are shown separately, then computed again for TotalImputado because the
        ' select list cannot reuse its own aliases. A receipt with 600 on adjustments and 350 on
        ' sales documents shows 600, 350 and 950.
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += " AS ""Ajustes"", "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += " AS ""CV"", "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += " AS ""TotalImputado"", "

        ' SinImputar is Importe minus TotalImputado, written out in full: with Importe 1000 and
        ' TotalImputado 950 it is 50.
        query += "("

        'los cheques que entraron la sumamos.
        query += "("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += ")"

        'Los ajustes y comprobantes de venta que hemos tomado de este recibo lo restamos
        query += " - "

        query += "("

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += ")"

        query += ")"

        query += " AS ""SinImputar"", "

        query += "r.obs_recibo AS ""Observaciones"", "

        ' Usuario is the operario stored on the receipt. The Operarios join also requires that row
        ' to exist.
        query += "o.des_operario AS ""Usuario"" "

        query += "FROM Recibos AS r, "
        query += "Operarios AS o, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND r.fk_id_operario = o.id_operario "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        ' Always filtered to a single client.
        query += "AND r.fk_id_cliente = " & idCliente & " "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' This WHERE copy of SinImputar must match the select-list copy. A receipt appears only
        ' when this copy is above Global_dblRedondeo, so fully applied receipts (0) and
        ' over-applied ones (negative) are both left out.
        query += "AND (("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM(ncvr.imp_comprobante_venta) "
        query += "From notas_creditos_ventas_en_recibos As ncvr "
        query += "Where ncvr.fk_id_recibo = r.id_recibo) "
        query += ",0) "

        query += ")"

        'Los ajustes y comprobantes de venta que hemos tomado de este recibo lo restamos
        query += " - "

        query += "("

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (raccc.imp_recibo_en_ajuste_cuenta_corriente_cliente) "
        query += "FROM Recibos_en_Ajustes_Cuenta_Corriente_Clientes AS raccc "
        query += "WHERE raccc.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += ")"

        query += ")"

        ' Invariant formatting keeps the decimal separator a dot whatever the thread's culture.
        query += "> " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture)

        query += " ORDER BY r.fec_recibo"

        getRecibosConSaldo_x_Cliente_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums receipt income per client zone between the months of desdeFecha and hastaFecha,
    ''' returning one row per zone with its id, name and Importe. This per-receipt total leaves out
    ''' credit notes. Only the month and year of the two dates are used; their day parts are
    ''' ignored.
    ''' </summary>
    Public Function getEstadisticaIngresosAgrupadoPorZona(ByVal esCtaCte As String, ByVal desdeFecha As Date, ByVal hastaFecha As Date) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "cz.id_cliente_zona AS ""ID"", "
        query += "cz.des_cliente_zona AS ""Zona"", "
        ' SUM over the per-receipt totals, grouped below by zone id and description. Zones with no
        ' matching receipt produce no row.
        query += "SUM("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += ")"

        ' The alias is quoted so the DataSet column keeps the capital I.
        query += " As ""Importe"" "

        query += "FROM Recibos AS r, "
        query += "tipos_recibos AS tr, "
        query += "Clientes AS c, "
        ' Because of the Clientes_Zonas join, receipts of clients whose zone id has no zone row
        ' are not counted in any group.
        query += "Clientes_Zonas AS cz "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "


        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Lower month bound: a receipt passes if its year is later than desdeFecha's, or if its
        ' month and its year are both at least desdeFecha's. With desdeFecha in month 3 of year Y,
        ' month 1 of Y+1 passes the first test, month 4 of Y passes the second, and month 2 of Y
        ' fails both.
        query += "AND ((date_part('year', r.fec_recibo) > " & desdeFecha.Year & ") "
        query += "OR (date_part('month', r.fec_recibo) >= " & desdeFecha.Month & " "
        query += "AND date_part('year', r.fec_recibo) >= " & desdeFecha.Year & ")) "

        ' Upper bound mirrors the lower one. With hastaFecha in month 6 of year Y, month 12 of Y-1
        ' passes because its year is earlier, month 6 of Y passes the second test, and month 7 of
        ' Y fails both.
        query += "AND ((date_part('year', r.fec_recibo) < " & hastaFecha.Year & ") "
        query += "OR (date_part('month', r.fec_recibo) <= " & hastaFecha.Month & " "
        query += "AND date_part('year', r.fec_recibo) <= " & hastaFecha.Year & ")) "

        ' Grouping by both id and description keeps each zone's name in the output. There is no
        ' ORDER BY, so rows come back in whatever order PostgreSQL produces.
        query += "GROUP BY "
        query += "cz.id_cliente_zona, "
        query += "cz.des_cliente_zona "


        getEstadisticaIngresosAgrupadoPorZona = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns one Double: the income of receipts from the start of fechaDesde to the end of
    ''' fechaHasta, optionally limited by the current-account flag. It uses the same six-term total
    ''' as getEstadisticaIngresosAgrupadoPorZona, without credit notes.
    ''' </summary>
    Public Function getEstadisticaIngresosPorDia(ByVal esCtaCte As String, ByVal fechaDesde As String, ByVal fechaHasta As String) As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection()

        query = "SELECT "
        query += "SUM("

        query += "Coalesce("
        query += "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query += "FROM "
        query += "Efectivo_Medio_de_Pago AS emp, "
        query += "Efectivo_Medio_De_Pago_en_Recibos AS empr "
        query += "WHERE "
        query += "emp.id_efectivo_medio_de_pago = empr.fk_id_efectivo_medio_de_pago "
        query += "AND empr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query += "FROM "
        query += "Otro_Medio_de_Pago AS omp, "
        query += "Otro_Medio_De_Pago_en_Recibos AS ompr "
        query += "WHERE "
        query += "omp.id_otro_medio_de_pago = ompr.fk_id_otro_medio_de_pago "
        query += "AND ompr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query += "FROM "
        query += "Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query += "WHERE "
        query += "mcb.id_movimiento_cuenta_bancaria = mcbr.fk_id_movimiento_cuenta_bancaria "
        query += "AND mcbr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "Coalesce("
        query += "(SELECT SUM(mtc.imp_movimiento_tarjeta_credito) "
        query += "FROM "
        query += "Movimientos_tarjeta_credito AS mtc, "
        query += "Movimientos_tarjeta_credito_en_Recibos AS mtcr "
        query += "WHERE "
        query += "mtc.id_movimiento_tarjeta_credito = mtcr.fk_id_movimiento_tarjeta_credito "
        query += "AND mtcr.fk_id_recibo = r.id_recibo) "
        query += ",0)"

        query += " + "

        query += "ABS("
        query += "Coalesce("
        query += "(SELECT SUM(cor.imp_comprobante_retencion) "
        query += "FROM "
        query += "Comprobantes_Retenciones AS cor, "
        query += "Comprobantes_Retenciones_en_Recibos AS corr "
        query += "WHERE "
        query += "cor.id_comprobante_retencion = corr.fk_id_comprobante_retencion "
        query += "AND corr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += ")"

        query += ")"

        query += " As ""Importe"" "

        query += "FROM Recibos AS r, "
        query += "tipos_recibos AS tr, "
        query += "Clientes AS c, "
        ' Clientes_Zonas is joined even though no zone column is selected, so a receipt counts
        ' only if its client's zone row exists.
        query += "Clientes_Zonas AS cz "

        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "

        If esCtaCte <> "" Then
            query += "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' If either date is empty, the sum covers receipts of the matching types from any date.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' Full-day bounds run from 00:00:00 on the first day to 23:59:59 on the last, compared
            ' inclusively by BETWEEN.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        End If

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The Importe column of the single aggregate row goes through util.obtenerNumeroNoNulo.
        ' Unlike the other single-amount methods, no separate empty-result branch is used.
        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

    End Function
#End Region

#Region "Encapsulados"
    ''' <summary>
    ''' Reads id_recibo from the current row of whatever result conPostgreSQL last loaded. That
    ''' result must have a column with exactly this name, and the return converts the value to Long
    ''' implicitly.
    ''' </summary>
    Public Function getid_recibo() As Long
        Return conPostgreSQL.getCampo("id_recibo")
    End Function
    ''' <summary>
    ''' Same pattern for nro_suc_recibo: read from the current row of the last loaded result and
    ''' converted to Long on return.
    ''' </summary>
    Public Function getnro_suc_recibo() As Long
        Return conPostgreSQL.getCampo("nro_suc_recibo")
    End Function
    ''' <summary>
    ''' Same pattern for nro_recibo, read from the current row of the last loaded result.
    ''' </summary>
    Public Function getnro_recibo() As Long
        Return conPostgreSQL.getCampo("nro_recibo")
    End Function
    ''' <summary>
    ''' Advances the cursor over the last loaded result. The Boolean comes straight from
    ''' conPostgreSQL.Siguiente, so loops should test it before reading fields through the getters.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function
    ''' <summary>
    ''' Reports whether the last loaded result has rows, passing through conPostgreSQL.estaVacio.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function
    ''' <summary>
    ''' Moves the shared cursor back to its first row, allowing a second pass over the same result
    ''' without running the query again.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Row count of the last loaded result, taken from TotalFilas.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function
#End Region

End Class
