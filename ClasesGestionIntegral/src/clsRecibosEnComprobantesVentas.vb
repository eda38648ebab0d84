' Reads and maintains the rows in Recibos_en_Comprobantes_Ventas that apply receipts to sales
' vouchers, by building SQL text and running it on PostgreSQL. The first class returns aggregated
' views as DataSets: the vouchers a receipt pays with their computed totals, the receipts paying
' one voucher with their payment totals, a commission listing, and the sum imputed to one voucher.
' The second class holds one imputation row as string fields. It loads that row by id, inserts it,
' deletes rows by receipt, client or voucher, and checks whether imputations exist. Both classes
' assign the same conPostgreSQL variable, and each query method creates and opens a new connection
' and closes it before returning, so the cursor helpers read whatever result the latest query left
' there.
Imports ClasesConexionGestionIntegral

Public Class clsRecibos_en_Comprobantes_Ventas

    ''' <summary>
    ''' Each method rebuilds this from scratch, and no method relies on an earlier value.
    ''' </summary>
    Private query As String
    Private util As New clsUtilidades

    ''' <summary>
    ''' Returns the highest imputation id as the text getCampo gives for the alias idRCV. The value
    ''' is read after closeConection, from the result that consultas left in conPostgreSQL.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT MAX(id_recibo_en_comprobante_venta) AS idRCV " & _
                "FROM Recibos_en_Comprobantes_Ventas"
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        Return conPostgreSQL.getCampo("idRCV")

    End Function

    ''' <summary>
    ''' Lists the active vouchers a receipt is applied to, leaving out credit notes, one row per
    ''' voucher and imputed amount, ordered by voucher date. Each row carries the voucher's computed
    ''' total (Importe) and the part covered by this receipt (Recibo).
    ''' </summary>
    Public Function getRecibos_en_Comprobantes_Ventas_idRecibo_Dataset(ByVal idRecibo As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "cv.id_comprobante_venta AS ""ID"", "
        query += "cv.fec_comprobante_venta AS ""Fecha"", "
        query += "cv.fec_venc_comprobante_venta AS ""Vencimiento"", "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "
        ' Pads the branch to four digits and the number to eight, so branch 3 and number 125 give
        ' "<type description> 0003-00000125". GROUP BY repeats the same expression because the
        ' column is grouped as an expression.
        query += "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta AS ""Comprobante"", "
        query += "Coalesce( "
        ' Each item's base is quantity × net plus its own discount percent of that amount, so a
        ' negative percent lowers it. The voucher's discount percent is then applied to that base
        ' in the same way. Example: 2 × 100 with item percent -10 gives 200 - 20 = 180, and
        ' voucher percent 0 keeps 180.
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "+ "
        ' VAT is each item's VAT percent of the discounted base above, so 21 on 180 gives 37.8.
        query += "SUM(icv.porc_iva_item_comprobante_venta * "
        query += "(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "+ "
        query += "(cv.porc_desc_comprobante_venta * "
        query += "((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
        query += "/ 100) ) "
        query += "/ 100) "
        query += "+ "
        ' Internal taxes are per unit, so quantity is multiplied by imp_int: 2 × 5 adds 10.
        query += "(SUM(icv.can_item_comprobante_venta * icv.imp_int_item_comprobante_venta)) "
        query += "+ "
        query += "Coalesce( "
        ' Perceptions come from a correlated scalar subquery outside any SUM, evaluated once per
        ' grouped voucher, and Coalesce makes them 0 when there are none. With 3 in perceptions
        ' the example totals 180 + 37.8 + 10 + 3 = 230.8.
        query += "(SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += ", 0 ) "
        query += ",0) "
        query += " AS ""Importe"", "
        query += "Coalesce( "
        query += "rcv.imp_recibo_en_comprobante_venta "
        query += ",0) "
        query += "AS ""Recibo"" "
        ' These are implicit inner joins, so a voucher with no item rows, or with no matching
        ' client or sale condition, does not appear. Clientes and Condiciones_Venta only filter;
        ' none of their columns are selected.
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Recibos_en_Comprobantes_Ventas AS rcv, "
        query += "Tipos_Comprobantes_Ventas AS tcv, "
        query += "Clientes AS c,"
        query += "Condiciones_Venta AS cov, "
        query += "Items_Comprobantes_Ventas AS icv "
        query += "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query += "AND rcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        ' idRecibo is a Long, so the concatenation writes a plain integer literal.
        query += "AND rcv.fk_id_recibo = " & idRecibo & " "
        query += "AND cv.fk_id_cliente = c.id_cliente "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        ' The voucher type flag leaves credit notes out.
        query += "AND tcv.es_nc = 'false' "
        query += "GROUP BY "
        query += "cv.id_comprobante_venta, "
        query += "cv.fec_comprobante_venta, "
        query += "cv.fec_venc_comprobante_venta, "
        query += "tcv.des_tipo_comprobante_venta "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(cv.nro_suc_comprobante_venta))) || cv.nro_suc_comprobante_venta) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(cv.nro_comprobante_venta)))) || cv.nro_comprobante_venta, "
        query += "rcv.imp_recibo_en_comprobante_venta "
        query += "ORDER BY cv.fec_comprobante_venta"

        Dim consulta As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return consulta

    End Function

    ''' <summary>
    ''' Commission listing of receipt imputations whose receipt has a non-zero commission percentage
    ''' and whose voucher commission percentage differs from the client's sales default. Each
    ''' optional filter is appended as an AND clause only when given, and the whole SQL is assembled
    ''' before the connection is opened.
    ''' </summary>
    Public Function getRecibos_en_Comprobantes_Ventas_Con_Porcentaje_Menor_DataSet(esCtaCte As String, _
                                                                                   Optional fechaDesde As String = "", _
                                                                                   Optional fechaHasta As String = "", _
                                                                                   Optional strTiposFechas As String = "", _
                                                                                   Optional FiltroNroRecibo As String = "", _
                                                                                   Optional FiltroCliente As String = "", _
                                                                                   Optional FiltroIDOperario As Long = 0) As DataSet

        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "r.fec_comision_recibo AS ""Imputación Comisión"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        query += "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query += "|| '-') || "
        query += "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "rcv.imp_recibo_en_comprobante_venta "
        query += " As ""Importe"", "
        ' Comisionable is the imputed amount less 14.5 percent of itself, so an imputation of 1000
        ' gives 1000 - 145 = 855.
        query += "rcv.imp_recibo_en_comprobante_venta - (14.5 * rcv.imp_recibo_en_comprobante_venta / 100) "
        query += " As ""Comisionable"", "
        query += "tr.es_ctacte AS ""EsCtaCte"", "
        ' The seller comes from the client's operator, not the receipt's, unlike the listing by
        ' voucher below.
        query += "o.des_operario AS ""Vendedor"" "
        query += "FROM Recibos AS r, "
        query += "recibos_en_comprobantes_ventas AS rcv, "
        query += "comprobantes_ventas AS cv, "
        query += "Operarios AS o, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "
        query += "WHERE rcv.fk_id_recibo = r.id_recibo "
        query += "AND rcv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND r.fk_id_cliente = c.id_cliente "
        query += "AND c.fk_id_operario = o.id_operario "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query += "AND r.porcentaje_comision <> 0 "
        query += "AND cv.porcentaje_comision <> c.porcentaje_comision_ventas "

        ' An empty string means no filter. Any other value goes through CBool, which throws for
        ' text it cannot read as Boolean, and the Boolean is written as True or False, which
        ' PostgreSQL accepts as boolean literals.
        If Not esCtaCte = "" Then
            query = query & "AND tr.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' Zero means every operator.
        If FiltroIDOperario <> 0 Then
            query = query & "AND (c.fk_id_operario = " & FiltroIDOperario & ") "
        End If

        If FiltroCliente <> "" Then

            ' Single quotes are doubled so the value stays one SQL literal. The % wildcards turn
            ' ILIKE into a case-insensitive substring match on the business name or the trade
            ' name.
            FiltroCliente = "%" & Replace(FiltroCliente, "'", "''") & "%"

            query = query & "AND ((c.raz_soc_cliente ILIKE '" & FiltroCliente & "') "
            query = query & "OR (c.nom_fan_cliente ILIKE '" & FiltroCliente & "')) "

        End If

        If FiltroNroRecibo <> "" Then
            ' A receipt number that is not numeric is skipped without an error.
            If util.esNumero(FiltroNroRecibo) Then
                query = query & "AND (r.nro_recibo = " & FiltroNroRecibo & ") "
            End If
        End If

        ' Both dates are needed. If either is empty, or strTiposFechas is neither COMPROBANTE nor
        ' COMISION, no date filter is added. CDate parses using the current culture, and Format
        ' then rewrites the date as yyyy-MM-dd.
        If Not fechaDesde = "" And Not fechaHasta = "" Then
            Select Case strTiposFechas
                Case "COMPROBANTE"
                    ' COMPROBANTE filters on the receipt timestamp, so the range is widened from
                    ' 00:00:00 on the first day to 23:59:59 on the last.
                    fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
                    fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
                    query = query & "AND (r.fec_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "COMISION"
                    ' COMISION compares the commission imputation date as plain dates.
                    fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd")
                    fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd")
                    query = query & "AND (r.fec_comision_recibo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If

        ' Ordering is textual on the formatted entry string. Zero padding makes numbers of the
        ' same type and branch sort numerically, e.g. 00000099 before 00000125.
        query = query & "ORDER BY "
        query = query & "tr.des_tipo_recibo "
        query = query & "|| ' ' || "
        query = query & "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query = query & "|| '-') || "
        query = query & "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo "

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Dim consulta As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return consulta

    End Function

    ''' <summary>
    ''' Lists the receipts applied to one voucher, one row per imputation, ordered by receipt date.
    ''' Each row shows the receipt's full paid total (Importe) next to the part imputed to this
    ''' voucher (Imputado).
    ''' </summary>
    Public Function getRecibos_en_Comprobantes_Ventas_idCV_Dataset(ByVal idCV As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "r.id_recibo AS ""ID"", "
        query += "r.fec_recibo AS ""Fecha"", "
        query += "tr.des_tipo_recibo "
        query += "|| ' ' || "
        ' Branch and number are not padded here, so branch 3 and number 125 give "<type> 3-125".
        query += "r.nro_suc_recibo "
        query += "|| '-' ||"
        query += "r.nro_recibo "
        query += "AS ""Entrada"", "
        query += "c.raz_soc_cliente AS ""Cliente"", "
        query += "Coalesce("
        ' Cash amounts are multiplied by imp_equivalente_peso before summing; the other payment
        ' types are summed as stored. Each type is wrapped in Coalesce so that a receipt without
        ' it adds 0 instead of making the total NULL.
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
        ' Inside this subquery the alias c is Cheques, which hides the outer Clientes c only
        ' within the subquery.
        query += "(SELECT SUM(c.imp_cheque) "
        query += "FROM "
        query += "Cheques AS c, "
        query += "Cheques_en_Recibos AS cr "
        query += "WHERE "
        query += "c.id_cheque = cr.fk_id_cheque "
        query += "AND cr.fk_id_recibo = r.id_recibo) "
        query += ",0)"
        query += " + "
        ' ABS makes retentions add as positive amounts whatever sign they are stored with.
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
        ' This last term totals the credit notes applied in this receipt, using the same item,
        ' VAT, internal-tax and perception formula as the listing by receipt, and * -1 subtracts
        ' it. Example: cash 100 at rate 1, a cheque of 500, a retention stored as -20 and a credit
        ' note of 50 give 100 + 500 + 20 - 50 = 570.
        query += "Coalesce("
        query += "("
        query += "(SELECT "
        query += "SUM(((icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta) + ((icv.porc_desc_item_comprobante_venta * (icv.can_item_comprobante_venta * icv.imp_neto_item_comprobante_venta)) / 100)) "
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
        ' The inner SELECT sums all perception rows of the invoice, and it counts only on the
        ' invoice's first item row, so the perception is added once per invoice.
        query += "SUM((SELECT SUM(pcv.imp_percepcion) "
        query += "FROM percepciones_x_comprobantes_ventas AS pcv "
        query += "WHERE pcv.fk_id_comprobante_venta = cv.id_comprobante_venta) "
        query += "* (CASE WHEN icv.id_item_comprobante_venta = (SELECT MIN(icv2.id_item_comprobante_venta) FROM Items_Comprobantes_Ventas AS icv2 WHERE icv2.fk_id_comprobante_venta = cv.id_comprobante_venta) THEN 1 ELSE 0 END) "
        query += "), 0 ) "
        query += "FROM "
        query += "Comprobantes_ventas AS cv, "
        query += "Items_Comprobantes_ventas AS icv, "
        query += "Notas_Creditos_Ventas_en_Recibos AS ncvr "
        query += "WHERE ncvr.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query += "AND ncvr.fk_id_recibo = r.id_recibo) "
        ' With no credit notes the subquery yields NULL, NULL * -1 stays NULL, and the surrounding
        ' Coalesce turns it into 0.
        query += ") * -1"
        query += ",0)"
        query += " As ""Importe"", "
        query += "Coalesce( "
        query += "rcv.imp_recibo_en_comprobante_venta "
        query += ",0) "
        query += "AS ""Imputado"", "
        query += "r.obs_recibo AS ""Observaciones"", "
        query += "o.des_operario AS ""Usuario"" "
        query += "FROM Recibos AS r, "
        query += "Recibos_en_Comprobantes_Ventas AS rcv, "
        query += "Operarios AS o, "
        query += "Clientes AS c, "
        query += "Tipos_Recibos AS tr "
        query += "WHERE r.fk_id_cliente = c.id_cliente "
        query += "AND rcv.fk_id_recibo = r.id_recibo "
        ' The user shown is the operator recorded on the receipt itself.
        query += "AND r.fk_id_operario = o.id_operario "
        query += "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        ' Only imputations to this voucher are listed, but Importe totals the whole receipt. When
        ' a receipt is spread over several vouchers, Importe is larger than Imputado.
        query += "AND rcv.fk_id_comprobante_venta = " & idCV & " "
        query += "ORDER BY r.fec_recibo"

        Dim consulta As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
        Return consulta

    End Function

    ''' <summary>
    ''' Advances through the result last left in the shared conPostgreSQL. It must follow one of the
    ''' query methods, and any query run from either class in between replaces that result.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports whether that same latest result has no rows.
    ''' </summary>
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Moves back to the first row of the latest result.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Returns the row count of whatever result the latest query left in conPostgreSQL.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Sums what all receipts impute to one voucher, counting the voucher only while its state is
    ''' 'activo'.
    ''' </summary>
    Public Function traerRecibosEnlazadosPorComprobanteVenta(ByVal idComprobanteVenta As Long) As Double

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        ' An aggregate without GROUP BY returns one row even when nothing matches, with a NULL
        ' sum. That NULL is passed to obtenerNumeroNoNulo before CDbl.
        query = "SELECT "
        query += "SUM (rcv.imp_recibo_en_comprobante_venta) "
        query += " AS ""Importe"" "
        query += "FROM Comprobantes_Ventas AS cv, "
        query += "Recibos_en_Comprobantes_Ventas AS rcv   "
        query += "WHERE rcv.fk_id_comprobante_venta  = cv.id_comprobante_venta "
        query += "AND cv.id_comprobante_venta  = " & idComprobanteVenta & " "
        query += "AND cv.estado_comprobante_venta = 'activo' "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            traerRecibosEnlazadosPorComprobanteVenta = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            traerRecibosEnlazadosPorComprobanteVenta = 0
        End If
        conPostgreSQL.closeConection()

    End Function

End Class

''' <summary>
''' Holds one imputation (receipt, voucher and amount) as strings between calls. The setters fill it
''' for guardarRecibo_en_Comprobante_Venta, getRecibo_en_Comprobante_Venta fills it from the
''' database, and the Long getters convert on read.
''' </summary>
Public Class clsRecibo_en_Comprobante_Venta

    Private util As New clsUtilidades
    Private MensajedeError, query As String
    ''' <summary>
    ''' All values are kept as text. The id is filled only by getRecibo_en_Comprobante_Venta,
    ''' because an insert leaves the id to the database.
    ''' </summary>
    Private v_id_recibo_en_comprobante_venta, v_fk_id_recibo As String
    Private v_fk_id_comprobante_venta, v_imp_recibo_en_comprobante_venta As String

    ''' <summary>
    ''' Resets every field to empty. Until a setter or a load refills them, the Long getters and
    ''' guardarRecibo_en_Comprobante_Venta throw on CLng of "".
    ''' </summary>
    Public Sub nuevoRecibo_en_Comprobante_Venta()
        v_id_recibo_en_comprobante_venta = ""
        v_fk_id_comprobante_venta = ""
        v_fk_id_recibo = ""
        v_imp_recibo_en_comprobante_venta = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row without an id column, so the database assigns the
    ''' id. Returns whatever insercion reports.
    ''' </summary>
    Public Function guardarRecibo_en_Comprobante_Venta() As Boolean

        query = "INSERT INTO Recibos_en_Comprobantes_Ventas "
        query &= "(fk_id_recibo, "
        query &= "imp_recibo_en_comprobante_venta, "
        query &= "fk_id_comprobante_venta) "
        ' CLng and CDbl throw on empty or non-numeric fields before anything is sent. The numbers
        ' are concatenated as text, the amount using the invariant culture.
        query &= "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query &= CDbl(v_imp_recibo_en_comprobante_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_comprobante_venta) & ") "
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        guardarRecibo_en_Comprobante_Venta = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        v_fk_id_comprobante_venta = fk_id_comprobante_venta
    End Sub

    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    Public Sub setimp_recibo_en_comprobante_venta(ByVal imp_recibo_en_comprobante_venta As String)
        v_imp_recibo_en_comprobante_venta = imp_recibo_en_comprobante_venta
    End Sub

    Public Function getimp_recibo_en_comprobante_venta() As String
        getimp_recibo_en_comprobante_venta = v_imp_recibo_en_comprobante_venta
    End Function

    Public Sub getRecibo_en_Comprobante_Venta(ByVal id_recibo_en_comprobante_venta As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT rcv.id_recibo_en_comprobante_venta, "
        query &= "rcv.fk_id_recibo, "
        query &= "rcv.imp_recibo_en_comprobante_venta, "
        query &= "rcv.fk_id_comprobante_venta "
        query &= "FROM Recibos_en_Comprobantes_Ventas AS rcv "
        query &= "WHERE rcv.id_recibo_en_comprobante_venta = " & id_recibo_en_comprobante_venta & " "
        conPostgreSQL.consultas(query)
        ' Fields are read after the connection is closed, from the result that consultas left in
        ' conPostgreSQL. The id and the amount go through obtenerNumeroNoNulo, and the two foreign
        ' keys go through obtenerValorNoNulo.
        conPostgreSQL.closeConection()

        v_id_recibo_en_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_recibo_en_comprobante_venta"))
        v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_imp_recibo_en_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_recibo_en_comprobante_venta"))

    End Sub

    ''' <summary>
    ''' CLng throws if the field is empty, for example right after nuevoRecibo_en_Comprobante_Venta.
    ''' </summary>
    Public Function getfk_id_comprobante_venta() As Long
        getfk_id_comprobante_venta = CLng(v_fk_id_comprobante_venta)
    End Function

    ''' <summary>
    ''' Only getRecibo_en_Comprobante_Venta sets the id. After nuevoRecibo_en_Comprobante_Venta it
    ''' is "" and CLng throws.
    ''' </summary>
    Public Function getid_recibo_en_comprobante_venta() As Long
        getid_recibo_en_comprobante_venta = CLng(v_id_recibo_en_comprobante_venta)
    End Function

    Public Function getfk_id_recibo() As Long
        getfk_id_recibo = CLng(v_fk_id_recibo)
    End Function

    ''' <summary>
    ''' Removes every imputation of one receipt and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarRecibo_en_Comprobante_Venta_x_idRecibo(ByVal idRecibo As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Recibos_en_Comprobantes_Ventas "
        query &= "WHERE (fk_id_recibo = " & idRecibo & ") "
        eliminarRecibo_en_Comprobante_Venta_x_idRecibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes the imputations of every receipt that belongs to the client, found through a
    ''' subquery on Recibos. The receipts themselves are not deleted.
    ''' </summary>
    Public Function eliminarRecibo_en_Comprobante_Venta_x_idCliente(ByVal idCliente As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Recibos_en_Comprobantes_Ventas "
        query &= "WHERE fk_id_recibo IN "
        query &= "(SELECT r.id_recibo FROM Recibos AS r "
        query &= "WHERE r.fk_id_cliente = " & idCliente & ") "
        eliminarRecibo_en_Comprobante_Venta_x_idCliente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes every imputation that points to one voucher, across all receipts.
    ''' </summary>
    Public Function eliminarRecibo_en_Comprobante_Venta_x_idCV(ByVal idCV As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM Recibos_en_Comprobantes_Ventas "
        query &= "WHERE (fk_id_comprobante_venta = " & idCV & ") "
        eliminarRecibo_en_Comprobante_Venta_x_idCV = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True when the receipt has at least one imputation row.
    ''' </summary>
    Public Function existeImputaciones_en_Recibo(ByVal idRecibo As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Recibos_en_Comprobantes_Ventas "
        query &= "WHERE (fk_id_recibo = " & idRecibo & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeImputaciones_en_Recibo = False
        Else
            existeImputaciones_en_Recibo = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Besides reporting whether the voucher has imputations, stores the fk_id_recibo of the row
    ''' getCampo reads in v_fk_id_recibo, so getfk_id_recibo afterwards returns that receipt. When
    ''' there are no imputations, the field keeps its previous value.
    ''' </summary>
    Public Function existeImputaciones_en_ComprobantesVentas(ByVal idCV As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query &= "FROM Recibos_en_Comprobantes_Ventas "
        query &= "WHERE (fk_id_comprobante_venta = " & idCV & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeImputaciones_en_ComprobantesVentas = False
        Else
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            existeImputaciones_en_ComprobantesVentas = True
        End If
        conPostgreSQL.closeConection()

    End Function

End Class
