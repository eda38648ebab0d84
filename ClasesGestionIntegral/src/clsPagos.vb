Imports ClasesConexionGestionIntegral

''' <summary>
''' Data access for supplier payments. Each query method puts a new connection object in
''' conPostgreSQL, builds its SQL in the shared query field, runs it and closes the connection. A
''' payment's amount is never read from one stored column. Each query rebuilds it as a sum of scalar
''' subqueries, one per payment method, so the same block has to be changed everywhere it is
''' repeated.
''' </summary>
Public Class clsPagos

    ''' <summary>
    ''' Created once in the constructor and reused by every call on this instance. In this class it
    ''' has only two jobs. esNumero decides whether a payment-number filter is written into the SQL,
    ''' and obtenerNumeroNoNulo turns the single summed value of the scalar methods into a Double.
    ''' Any method that touches util depends on the instance having been built through New.
    ''' </summary>
    Dim util As clsUtilidades
    ''' <summary>
    ''' Every method starts with "query = ..." and so discards any earlier text. Two queries built
    ''' at the same time on one instance would mix their text.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Only util is prepared here. No connection is opened and no query is built. Each query method
    ''' creates and opens its own clsConectarPostgreSQL when it runs, so one instance can be kept
    ''' and reused across many calls.
    ''' </summary>
    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Returns the highest id_pago as text. On an empty Pagos table MAX yields one row holding
    ''' NULL, not zero rows.
    ''' </summary>
    Public Function MaximoValor() As String

        ' Assigning a new connection object discards whatever result conPostgreSQL held. A caller
        ' still walking an earlier result with siguiente or the row getters loses it once this
        ' method runs. Every query method in this class begins with this same replacement.
        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The alias is not quoted, so PostgreSQL folds it to lowercase and the result column is
        ' named idpago. MAX runs over the whole table with no supplier, type or date condition, so
        ' the value is the highest id stored, not the highest of any filtered list.
        query = "SELECT MAX(id_pago) AS idPago FROM Pagos"

        ' consultas keeps the result inside conPostgreSQL instead of returning a DataSet. That is
        ' what lets getCampo read the single value a few steps later.
        conPostgreSQL.consultas(query)

        ' The connection is closed before the value is read. getEstadisticaEgresosPorDia uses the
        ' same close-then-read order. traerImportePagos_x_Proveedor_PorMes and
        ' traerImportePagos_x_Proveedor_HastaFecha read their value first and close afterwards.
        conPostgreSQL.closeConection()

        ' Whatever getCampo yields for the single row is returned unchanged, including for the
        ' empty-table case, so the caller has to handle that value before treating it as a number.
        Return conPostgreSQL.getCampo("idPago")

    End Function

    ''' <summary>
    ''' Lists payments with the amount split into one column per method and the total in "Importe".
    ''' esCtaCte is either "" (no filter) or a string CBool accepts. A FiltroIDCaja or
    ''' FiltroIDTipoPago of 0 adds no condition. A box filter is applied inside each method
    ''' subquery, on that method's link table, so a payment split across boxes shows only the part
    ''' taken from the chosen box.
    ''' </summary>
    Public Function getPagosCaja_DataSet(esCtaCte As String, _
                                         Optional fechaDesde As String = "", _
                                         Optional fechaHasta As String = "", _
                                         Optional FiltroNroPago As String = "", _
                                         Optional FiltroProveedor As String = "", _
                                         Optional FiltroIDCaja As Int64 = 0, _
                                         Optional FiltroIDTipoPago As Int64 = 0, _
                                         Optional FiltroIDCuenta As Int64 = 0 _
                                         ) As DataSet

        ' Receives the DataSet built by consultas_DataSet and is returned as is. It holds one row
        ' per payment that passes the filters, ordered by fec_pago, with the quoted column names
        ' written in the SELECT below.
        Dim dstPagosCaja As DataSet
        
        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The SELECT yields ID, Fecha and Proveedor, then seven per-method columns (Efectivo, Dep.
        ' Bancario, Otros, Transf., Cheque Tercero, Cheque Propio, Tarjeta Crédito), then N.C.,
        ' Importe, Observaciones and Usuario. The aliases are double-quoted, so their case,
        ' spaces, dots and accent reach the DataSet exactly as written. Any code that reads these
        ' columns by name depends on that exact spelling.
        query = "SELECT "
        query = query + "p.id_pago AS ""ID"", "
        query = query + "p.fec_pago AS ""Fecha"", "
        ' The supplier name comes from the joined Proveedores row. It is also listed in the GROUP
        ' BY, which is what allows it in the SELECT list of this grouped query.
        query = query + "pro.raz_soc_proveedor AS ""Proveedor"", "

        'efectivo

        query = query + "Coalesce("
        ' The retention sum has no column of its own. It is added into "Efectivo", so the
        ' per-method columns together still equal "Importe". The retention subquery never takes
        ' the FiltroIDCaja condition, so retentions count in full even when a box is chosen.
        query = query + "(SELECT SUM(rg.imp_retencion) "
        ' Retentions come from a single table tied straight to the payment through rg.fk_id_pago.
        ' Unlike every payment method below, there is no link table in between.
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        ' Each Coalesce turns the NULL that SUM returns over no rows into 0. Without it, a payment
        ' that lacks any single method would get NULL for the whole sum.
        query = query + ",0)"

        ' The retention sum and the weighted cash sum are added before the alias is applied. A
        ' payment with 50 withheld and 100 in cash at factor 1 shows 150 under Efectivo and adds
        ' the same 150 to Importe.
        query = query + " + "

        query = query + "Coalesce("
        ' Each cash row is weighted by its imp_equivalente_peso before summing. For example, 100
        ' with a factor of 1.5 contributes 150.
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        ' The comma-separated FROM is an inner join whose condition sits in the WHERE below. A
        ' cash row with no link row adds nothing to the sum, and neither does a link row pointing
        ' at a cash row that does not exist. The same join pattern is used by every method block
        ' that has a link table.
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        ' Each optional condition below starts with AND, so this join condition has to stay first
        ' in the subquery's WHERE.
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "

        ' FiltroIDCaja is an Int64, so it goes into the SQL as a bare number with no quotes. The
        ' value 0 means all boxes and adds nothing.
        If FiltroIDCaja <> 0 Then
            ' With FiltroIDCaja 7, this appends "AND empp.fk_id_caja = 7 ". The trailing space
            ' keeps the number apart from the AND that follows. Without it the number would run
            ' into the next keyword and the statement would not parse.
            query = query + "AND empp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' p.id_pago refers to the Pagos row of the outer query, which makes the subquery
        ' correlated: it is evaluated for each payment in the result. The parenthesis here closes
        ' the subquery, and the ",0)" on the next line closes the Coalesce opened before it.
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        ' With a box chosen, a payment whose cash came from another box still shows its retentions
        ' under Efectivo, because the retention term above is never filtered by box.
        query = query + " AS ""Efectivo"", "

        'deposito bancario

        query = query + "Coalesce("
        ' Deposits are weighted by imp_equivalente_peso in the same way as cash.
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        ' Deposits have their own link table, so the box condition below tests edbp.fk_id_caja on
        ' its own. One payment can show cash from the chosen box and no deposit, or the reverse.
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "

        If FiltroIDCaja <> 0 Then
            query = query + "AND edbp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        ' An alias that holds a space and a dot is valid only as a double-quoted identifier. Each
        ' pair of doubled quotes in the VB string produces one double quote in the SQL.
        query = query + " AS ""Dep. Bancario"", "

        'otros medios de pagos

        query = query + "Coalesce("
        ' Other payment methods and bank transfers are summed as stored, with no weighting factor.
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query = query + "AND ompp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " AS ""Otros"", "

        'transferencias bancarias

        query = query + "Coalesce("
        ' Transfer amounts are summed with their stored sign. A movement stored as -200 lowers
        ' Transf. and Importe by 200 instead of adding to them.
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "

        If FiltroIDCaja <> 0 Then
            query = query + "AND mcbp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " AS ""Transf."", "

        'cheques de terceros

        query = query + "Coalesce("
        ' Third-party cheques are summed as stored. Unlike own cheques, they have no ABS.
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "

        If FiltroIDCaja <> 0 Then
            query = query + "AND cp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " AS ""Cheque Tercero"", "

        'cheque propio

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "

        If FiltroIDCaja <> 0 Then
            query = query + "AND cpp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"
        query = query + " AS ""Cheque Propio"", "

        'tarjeta de credito

        query = query + "Coalesce("
        ' Card amounts come from one table with no detail join. The box condition goes on that
        ' same table.
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago "

        If FiltroIDCaja <> 0 Then
            query = query + "AND tcpp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' Here the subquery's closing parenthesis comes after the optional box condition, because
        ' the p.id_pago correlation is written first.
        query = query + ") ,0)"
        query = query + " As ""Tarjeta Crédito"",  "

        'nota de credito

        query = query + "Coalesce("
        ' Credit notes applied to this payment, rebuilt from their items. Per item, base = qty ×
        ' net + item discount % × qty × net / 100. The note's header discount % is then applied to
        ' that base. IVA % is applied to base plus header discount, and internal taxes are qty ×
        ' imp_int. Because the percentages are added, a discount lowers the amount only when it is
        ' stored as a negative percentage. Example: qty 2, net 100, item discount -10, header 0,
        ' IVA 21, internal 5. Base is 200 - 20 = 180, IVA is 37.8, internal is 10, total 227.8,
        ' which shows as -227.8 after the * -1.
        query = query + "("
        ' The three SUMs below run over the same joined rows, one row per item of each credit note
        ' linked to this payment. If one note were linked to the payment by two nccp rows, each of
        ' its items would appear twice and the note would be counted twice.
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        ' porc_desc_comprobante_compra belongs to the note header, so the same rate sits on every
        ' item row and scales each item's base before summing. Items with bases 100 and 50 and a
        ' header rate of -10 give 150 - 15 = 135.
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        ' The IVA rate is read per item, so items taxed at different rates are handled separately
        ' before the sum. With no header discount, a base of 100 at 21 and a base of 50 at 10.5
        ' add 21 + 5.25 = 26.25.
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        ' Internal taxes are quantity times a per-unit amount. Neither discount nor IVA applies to
        ' them, so 3 units with imp_int 2 add 6.
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        ' A credit note with no item rows produces no joined rows, so this subquery yields NULL
        ' and the Coalesce below turns it into 0. Its special-regime amounts, if it has any, are
        ' still picked up by the separate block that follows.
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "

        ' The box is tested on the nccp row, the same row that ties the note to this payment. The
        ' box of that link decides whether the note counts.
        If FiltroIDCaja <> 0 Then
            query = query + "AND nccp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        ' The * -1 makes credit notes reduce the total. It sits inside the Coalesce, so a payment
        ' with no credit note still gets 0.
        query = query + ") * -1"
        ' This ",0)" closes the outer Coalesce, so * -1 is applied before NULL is replaced. NULL *
        ' -1 stays NULL and only then becomes 0.
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        ' Special-regime amounts of the same credit notes, also negated. The notes are looked up
        ' again through nccp, so this block needs the same box condition as the item block above.
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "

        If FiltroIDCaja <> 0 Then
            query = query + "AND nccp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        ' The doubled parenthesis wraps the scalar subquery so that * -1 applies to its value as a
        ' whole. A note with no regime rows leaves NULL, which the Coalesce turns into 0.
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        ' "N.C." is the credit-note value plus its special-regime amounts, both negated.
        query = query + " As ""N.C."",  "

        'importe

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'efectivo

        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query = query + "AND empp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "

        'deposito bancario

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "

        If FiltroIDCaja <> 0 Then
            query = query + "AND edbp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "

        'otros medios de pago

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "

        If FiltroIDCaja <> 0 Then
            query = query + "AND ompp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "

        'transferencias bancarias

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "

        If FiltroIDCaja <> 0 Then
            query = query + "AND mcbp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "

        'cheque

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "

        If FiltroIDCaja <> 0 Then
            query = query + "AND cp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "

        'cheque propio

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "

        If FiltroIDCaja <> 0 Then
            query = query + "AND cpp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"
        query = query + " + "

        'tarjeta credito

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago "

        If FiltroIDCaja <> 0 Then
            query = query + "AND tcpp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + ") ,0)"
        query = query + " + "

        'nota de credito

        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "

        If FiltroIDCaja <> 0 Then
            query = query + "AND nccp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "

        If FiltroIDCaja <> 0 Then
            query = query + "AND nccp.fk_id_caja = " & FiltroIDCaja & " "
        End If

        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        ' A worked example with no box filter: retention 20, cash 100 at factor 1, an own cheque
        ' stored as -300 and a credit note worth 50. Importe is 20 + 100 + 300 - 50 = 370, and the
        ' per-method columns plus N.C. add up to the same 370.
        query = query + " As ""Importe"",  "

        'otros datos

        query = query + "p.obs_pago AS ""Observaciones"", "
        ' The operator's description comes from the Operarios join. It is one of the GROUP BY
        ' columns below, which is what lets it appear here.
        query = query + "o.des_operario AS ""Usuario"" "

        'filtros

        query = query + "FROM Pagos AS p, "
        query = query + "Tipos_Pagos AS tp, "
        query = query + "Operarios AS o, "
        query = query + "Proveedores AS pro "

        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        query = query + "AND p.fk_id_operario = o.id_operario "

        ' A FiltroIDTipoPago of 0 means all payment types.
        If FiltroIDTipoPago <> 0 Then
            ' This condition and the esCtaCte test below can both be present, and a row must then
            ' satisfy both. Like the box filter, the type id is an Int64 written unquoted. For
            ' example, 3 appends "AND p.fk_id_tipo_pago = 3 ".
            query = query + "AND p.fk_id_tipo_pago = " & FiltroIDTipoPago & " "
        End If

        If esCtaCte <> "" Then
            ' CBool turns the string into a Boolean, and & writes it as True or False, which
            ' PostgreSQL reads as a boolean literal. A string that CBool cannot convert throws
            ' InvalidCastException before any SQL runs.
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'excluyo los que sean 0$ en total
        query = query + "AND (Coalesce("
        ' The total is written out again because PostgreSQL does not let WHERE refer to the
        ' "Importe" alias. The test is an exact "<> 0" with no tolerance. A payment whose parts
        ' cancel out is dropped, while one with a tiny leftover stays.
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        ' The box conditions are repeated inside this test as well. With a box chosen, a payment
        ' that took nothing from that box sums to its retentions alone. With 30 withheld it stays
        ' in the list showing 30; with nothing withheld it is dropped.
        If FiltroIDCaja <> 0 Then
            query = query + "AND empp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        If FiltroIDCaja <> 0 Then
            query = query + "AND edbp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        If FiltroIDCaja <> 0 Then
            query = query + "AND ompp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        If FiltroIDCaja <> 0 Then
            query = query + "AND mcbp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'cheque

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        If FiltroIDCaja <> 0 Then
            query = query + "AND cp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'cheque propio

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        If FiltroIDCaja <> 0 Then
            query = query + "AND cpp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        query = query + " + "

        'tarjeta credito

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago "
        If FiltroIDCaja <> 0 Then
            query = query + "AND tcpp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + ") ,0)"

        'nota de credito

        query = query + " + "

        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        If FiltroIDCaja <> 0 Then
            query = query + "AND nccp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        If FiltroIDCaja <> 0 Then
            query = query + "AND nccp.fk_id_caja = " & FiltroIDCaja & " "
        End If
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        ' Every condition appended after this point starts with AND, so this comparison has to
        ' close the zero-total test before any of them is added.
        query = query + ") <> "
        query = query + " 0 "

        If FiltroProveedor <> "" Then
            ' Single quotes are doubled so the name stays inside the SQL literal. The % on both
            ' sides makes ILIKE a case-insensitive substring match. A % or _ typed by the user
            ' still acts as a wildcard.
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            ' Only raz_soc_proveedor is searched here, while getPagos_DataSet matches the same
            ' pattern against the trade name as well. FiltroProveedor is passed ByVal, the VB
            ' default when nothing is written, so wrapping it in % signs does not change the
            ' caller's variable.
            query = query + "AND (pro.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
        End If

        If FiltroNroPago <> "" Then
            ' Text that util.esNumero rejects is dropped without notice. The list then comes back
            ' filtered only by the other conditions rather than coming back empty.
            If util.esNumero(FiltroNroPago) Then
                ' The number is matched against p.nro_pago alone, so payments from different
                ' branches that share a number all appear.
                query = query + "AND (p.nro_pago = " & FiltroNroPago & ") "
            End If
        End If

        'agrego la fecha desde y hasta exacta de la consulta
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' CDate parses with the current culture. Both dates must be given; with only one, no
            ' date filter is added. The upper bound is set to 23:59:59 so the inclusive BETWEEN
            ' takes in payments made during the last day. The same date for both bounds returns
            ' that whole day.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' Both parameters are overwritten with the formatted text, but they are ByVal, so the
            ' caller keeps its own strings. The custom pattern yyyy-MM-dd writes literal hyphens,
            ' so the text sent to PostgreSQL does not vary with culture, even though CDate reads
            ' the input with the current culture. If fechaDesde falls after fechaHasta, BETWEEN
            ' matches nothing and an empty result comes back.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            'para traer los pagos del dia de hoy tambien , y verlos en un DataGridView
            query = query + "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If


        ' Every selected column is either listed here or a subquery keyed on p.id_pago, which the
        ' GROUP BY accepts. The joins already give one row per payment, so grouping does not merge
        ' payments.
        query = query + "GROUP BY "
        query = query + "p.id_pago, "
        query = query + "p.fec_pago, "
        query = query + "pro.raz_soc_proveedor, "
        query = query + "p.obs_pago, "
        query = query + "o.des_operario "

        ' Only fec_pago is sorted, so payments with the same timestamp come back in no fixed order
        ' from one run to the next.
        query = query + "ORDER BY p.fec_pago"

        ' consultas_DataSet returns the rows as a DataSet, which this method hands back after
        ' closing the connection.
        dstPagosCaja = conPostgreSQL.consultas_DataSet(query)

        ' The DataSet has been returned before this close, so the caller receives it after the
        ' connection is closed.
        conPostgreSQL.closeConection()

        Return dstPagosCaja

    End Function

    ''' <summary>
    ''' Total paid to one supplier in one calendar month, returned as a Double. Mes is 1 to 12 and
    ''' Anio is the full year, both matched with date_part against fec_pago. Card amounts are
    ''' included, but credit notes and special-regime amounts are not, so this can differ from
    ''' "Importe" in getPagosCaja_DataSet.
    ''' </summary>
    Public Function traerImportePagos_x_Proveedor_PorMes(idProveedor As Int64, _
                                                        Mes As Integer, _
                                                        Anio As Integer, _
                                                        Optional strNoMostrarTodo As String = "") As Double

        ' Set either from the summed value or to 0, and returned as the method's result.
        Dim dblImporte As Double

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The outer SUM adds the per-payment totals of all matching payments. With no matching
        ' payment it returns one row holding NULL.
        query = "SELECT SUM("
        ' The per-payment expression inside the outer SUM adds retentions, cash, deposits, other
        ' methods, transfers, cards, third-party cheques and own cheques, in that order. No
        ' credit-note or special-regime term is part of it.
        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "
        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        query = query + ") "
        query = query + " As ""Importe"" "

        query = query + "FROM Pagos AS p, "
        query = query + "Proveedores AS pro, "
        ' tipos_pagos is joined even when strNoMostrarTodo is empty. A payment whose type row
        ' cannot be matched is therefore never counted.
        query = query + "tipos_pagos AS tp "
        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "

        ' idProveedor, Mes and Anio are numeric and go into the SQL unquoted.
        query = query + "AND pro.id_proveedor = " & idProveedor & " "
        ' Matching month and year through date_part covers the whole month at any time of day,
        ' with no end-of-month arithmetic. A Mes outside 1 to 12 matches no payment, so the sum
        ' stays NULL.
        query = query + "AND date_part('month', p.fec_pago) = " & Mes & " "
        query = query + "AND date_part('year', p.fec_pago) = " & Anio & " "

        If strNoMostrarTodo <> "" Then
            ' The text is lowercased, quoted and compared with a boolean column. 'true' and
            ' 'false' work; text PostgreSQL cannot read as a boolean makes the query fail. Quotes
            ' are doubled so the text stays inside the literal.
            query = query + "AND tp.es_ctacte = '" & Replace(LCase(strNoMostrarTodo), "'", "''") & "' "
        End If

        conPostgreSQL.consultas(query)

        ' The single SUM value, possibly NULL, is passed to obtenerNumeroNoNulo. The estaVacio
        ' branch covers a result with no row at all and returns 0.
        If conPostgreSQL.estaVacio() = False Then
            ' estaVacio is checked before reading, so an empty result never reaches getCampo.
            dblImporte = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            dblImporte = 0
        End If

        ' Closing happens after the value has been read and converted, the reverse of the order in
        ' MaximoValor.
        conPostgreSQL.closeConection()

        Return dblImporte

    End Function

    ''' <summary>
    ''' Payments of one supplier that are not fully applied. "Importe" is the payment total, card
    ''' amounts included. "Ajustes" and "CC" are the parts applied to current-account
    ''' adjustments and to purchase invoices, "TotalImputado" is their sum, and "SinImputar" is
    ''' Importe minus TotalImputado. Example: Importe 1000, Ajustes 200 and CC 799.99 give
    ''' SinImputar 0.01, and the row appears only if Global_dblRedondeo is below 0.01.
    ''' </summary>
    Public Function getPagosConSaldo_x_Proveedor_DataSet(idProveedor As Int64, esCtaCte As String) As DataSet

        ' Holds the DataSet returned below. It contains only payments whose unapplied balance is
        ' above the tolerance, ordered by date.
        Dim dstPagos As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The columns are ID, Fecha, Salida, Proveedor, Importe, Ajustes, CC, TotalImputado,
        ' SinImputar, Observaciones and Usuario. None of the amounts here takes a box condition.
        query = "SELECT "
        query = query + "p.id_pago AS ""ID"", "
        query = query + "p.fec_pago AS ""Fecha"", "
        ' Joining with || yields NULL if any part is NULL, so a missing type, branch or number
        ' blanks the whole "Salida".
        query = query + "tp.des_tipo_pago "
        query = query + "|| ' ' || "
        query = query + "p.nro_suc_pago "
        query = query + "|| '-' ||"
        query = query + "p.nro_pago "
        query = query + "AS ""Salida"", "

        query = query + "pro.raz_soc_proveedor AS ""Proveedor"", "

        ' Importe here adds retentions, cash, deposits, other methods, transfers, cards,
        ' third-party cheques, own cheques, credit notes and their special-regime amounts. It uses
        ' the same set of terms as getPagos_DataSet, with no box condition.
        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "
        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        'nota de credito

        query = query + " + "

        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "


        query = query + " As ""Importe"",  "

        'query de imputado

        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " AS ""Ajustes"", "

        ' Applications to purchase invoices follow the same pattern: each
        ' Pagos_en_Comprobantes_Compras row of this payment adds its amount, and none gives 0.
        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " AS ""CC"", "

        ' "TotalImputado" repeats both subqueries because a SELECT column cannot use another
        ' column's alias.
        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " AS ""TotalImputado"", "

        ' "SinImputar" repeats the Importe expression for the same reason. It must stay identical
        ' to "Importe" or the two columns will disagree.
        query = query + "("
        'saldo del pago
        query = query + "("
        ' Inside SinImputar the terms come in a different order, with cash before retentions. The
        ' sum is the same; what matters is that exactly the same terms are present as in Importe.
        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        'muestro tambien la nota de credito

        query = query + " + "

        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        ' The applied parts are grouped in parentheses so that both are subtracted. Without them
        ' the CC amount would be added back.
        query = query + " - "

        ' For example, Importe 1000, Ajustes 300 and CC 200 give 1000 - (300 + 200) = 500
        ' unapplied.
        query = query + "("
        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM (pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"
        ' Closes the balance expression and the parenthesis opened before it.
        query = query + "))"
        query = query + " AS ""SinImputar"", "

        query = query + "p.obs_pago AS ""Observaciones"", "
        query = query + "o.des_operario AS ""Usuario"" "

        query = query + "FROM Pagos AS p, "
        query = query + "Tipos_Pagos AS tp, "
        query = query + "Operarios AS o, "
        query = query + "Proveedores AS pro "

        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        query = query + "AND p.fk_id_operario = o.id_operario "
        ' idProveedor is an Int64 and goes into the SQL unquoted.
        query = query + "AND p.fk_id_proveedor = " & idProveedor & " "

        If esCtaCte <> "" Then
            ' Same conversion as in getPagosCaja_DataSet: the string becomes True or False in the
            ' SQL, and text CBool cannot read stops the method before the query runs.
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If


        ' The unapplied balance is written out a third time because WHERE cannot use the
        ' "SinImputar" alias. Keep it identical to the column, or the rows returned and the
        ' balance shown will disagree.
        query = query + "AND "
        ' A payment with no applications keeps its whole total as its balance. It is listed
        ' whenever that total is above the tolerance.
        query = query + "("


        'saldo del pago
        query = query + "("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "

        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        'nota de credito

        query = query + " + "

        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        ' This parenthesis closes the payment total, so the group that follows is subtracted from
        ' the whole total and not only from the last credit-note term.
        query = query + ") "
        query = query + " - "
        query = query + "("
        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        ' Closes the parenthesis opened right after AND, so the comparison below applies to the
        ' whole balance.
        query = query + ")"
        ' Global_dblRedondeo is the tolerance. A balance equal to or below it counts as fully
        ' applied and the payment is hidden. If the tolerance is zero or positive, negative
        ' balances, where more was applied than paid, are hidden too.
        query = query + " > " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture)

        ' The leading space matters, because the tolerance text before it ends without one.
        ' Without the space, ORDER would run into the number.
        query = query + " ORDER BY p.fec_pago"

        dstPagos = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return dstPagos

    End Function

    ''' <summary>
    ''' Sum of one supplier's payment totals up to and including fechaHasta. An idProveedor of 0
    ''' means all suppliers, and an empty fechaHasta means no date limit. Card amounts are part
    ''' of this total. Both optional flags act only on the exact text "True". strSoloPagosSinEnlazar
    ''' keeps only payments with no row in pagos_en_comprobantes_compras.
    ''' strNoIncluirNCEnImporteFinal drops credit notes and their special-regime amounts.
    ''' </summary>
    Public Function traerImportePagos_x_Proveedor_HastaFecha(idProveedor As Int64, _
                                                              esCtaCte As String, _
                                                              Optional fechaHasta As String = "", _
                                                              Optional strSoloPagosSinEnlazar As String = "", _
                                                              Optional strNoIncluirNCEnImporteFinal As String = "" _
                                                        ) As Double

        ' Set from the single summed value or to 0, and returned. The sum covers every matching
        ' payment, not one row per payment.
        Dim dblImporte As Double

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The outer SUM opened here is closed after the optional credit-note block, so that
        ' block's terms are added inside it.
        query = "SELECT SUM("
        ' The fixed terms are retentions, cash, deposits, other methods, transfers, cards,
        ' third-party cheques and own cheques. Credit-note terms are appended only when the flag
        ' below allows it.
        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "
        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        ' The comparison is a case-sensitive string match: "true" or "1" leave the credit notes
        ' in.
        If strNoIncluirNCEnImporteFinal <> "True" Then

            ' The " + " sits inside the If. When credit notes are left out, the expression ends at
            ' the own-cheque ABS with no operator left hanging.
            query = query + " + "

            query = query + "Coalesce("
            query = query + "("
            query = query + "(SELECT "
            query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "+ "
            query = query + "(cc.porc_desc_comprobante_compra * "
            query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "/ 100) ) "
            query = query + "+ "
            query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
            query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "+ "
            query = query + "(cc.porc_desc_comprobante_compra * "
            query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "/ 100) ) "
            query = query + "/ 100) "
            query = query + "+ "
            query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
            query = query + "FROM Comprobantes_Compras AS cc, "
            query = query + "Items_Comprobantes_Compras AS icc, "
            query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
            query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_pago = p.id_pago) "
            query = query + ") * -1"
            query = query + ",0) "

            'regimen especial de la nota de credito
            query = query + "+"
            query = query + "Coalesce( "
            query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
            query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
            query = query + "Comprobantes_Compras AS cc, "
            query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
            query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_pago = p.id_pago))"
            query = query + "* -1"
            query = query + ", 0 ) "
        End If

        ' Closes the outer SUM. Any term added to the total must come before this line.
        query = query + ") "
        ' Unquoted, so the result column reaches conPostgreSQL as importe, in lowercase.
        query = query + " As Importe "

        query = query + "FROM Pagos AS p, "
        query = query + "Proveedores AS pro, "
        query = query + "tipos_pagos AS tp "
        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "

        ' With 0, the supplier join still applies. Payments without a matching supplier row stay
        ' excluded even when every supplier is summed.
        If idProveedor <> 0 Then
            query = query + "AND pro.id_proveedor = " & idProveedor & " "
        End If

        ' NOT IN leaves out a payment linked to any purchase invoice, even partly. If that table's
        ' fk_id_pago ever held NULL, NOT IN would match no payment at all.
        If strSoloPagosSinEnlazar = "True" Then
            query = query + "AND p.id_pago NOT IN "
            ' The subquery does not depend on the outer payment. The list of linked payment ids is
            ' the same for every row, and each payment is tested against it.
            query = query + "(SELECT pcc.fk_id_pago FROM pagos_en_comprobantes_compras AS pcc) "
        End If

        If esCtaCte <> "" Then
            ' Same CBool conversion as in the other methods: True or False is written into the
            ' SQL, and unreadable text throws before the query runs.
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If fechaHasta <> "" Then
            ' Combined with <=, the 23:59:59 bound takes in the whole last day.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' There is no lower bound, so the total runs from the earliest payment up to the end
            ' of fechaHasta. With an empty fechaHasta, every payment that passes the other filters
            ' is summed.
            query = query + "AND (p.fec_pago <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() = False Then
            dblImporte = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            dblImporte = 0
        End If

        conPostgreSQL.closeConection()

        Return dblImporte

    End Function

    ''' <summary>
    ''' Payments of one supplier made after fechaDesde, one row per payment. The total is built as
    ''' in traerImportePagos_x_Proveedor_HastaFecha, card amounts included, with the same two
    ''' "True" flags. The aliases are unquoted, so PostgreSQL folds them to lowercase: the DataSet
    ''' columns are id, fecha, salida, proveedor, importe and observaciones.
    ''' </summary>
    Public Function getPagos_x_idProveedor_DesdeFecha_DataSet(idProveedor As Int64, fechaDesde As String, esCtaCte As String, _
                                                              Optional strSoloPagosSinEnlazar As String = "", _
                                                              Optional strNoIncluirNCEnImporteFinal As String = "" _
                                                              ) As DataSet

        ' Returned as is, with one row per payment of the supplier after fechaDesde, ordered by
        ' date.
        Dim dstPagos As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query + "p.id_pago AS ID, "
        query = query + "p.fec_pago AS Fecha, "
        ' Unlike getPagos_DataSet, the branch and number are not zero-padded here.
        query = query + "tp.des_tipo_pago "
        ' The numbers are joined as text with no padding. Branch 3 and number 125 give the type
        ' description followed by " 3-125". A NULL in any of the parts makes Salida NULL.
        query = query + "|| ' ' || "
        query = query + "p.nro_suc_pago "
        query = query + "|| '-' || "
        query = query + "p.nro_pago AS Salida, "
        query = query + "pro.raz_soc_proveedor AS Proveedor, "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + " + "


        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        If strNoIncluirNCEnImporteFinal <> "True" Then

            query = query + " + "

            query = query + "Coalesce("
            query = query + "("
            query = query + "(SELECT "
            query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "+ "
            query = query + "(cc.porc_desc_comprobante_compra * "
            query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "/ 100) ) "
            query = query + "+ "
            query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
            query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "+ "
            query = query + "(cc.porc_desc_comprobante_compra * "
            query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
            query = query + "/ 100) ) "
            query = query + "/ 100) "
            query = query + "+ "
            query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
            query = query + "FROM Comprobantes_Compras AS cc, "
            query = query + "Items_Comprobantes_Compras AS icc, "
            query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
            query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_pago = p.id_pago) "
            query = query + ") * -1"
            query = query + ",0) "

            query = query + "+"
            query = query + "Coalesce( "
            query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
            query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
            query = query + "Comprobantes_Compras AS cc, "
            query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
            query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
            query = query + "AND nccp.fk_id_pago = p.id_pago))"
            query = query + "* -1"
            query = query + ", 0 ) "
        End If

        ' The alias is added after the optional block, so the column keeps its name whether or not
        ' credit notes are included.
        query = query + " As Importe, "

        ' There is no GROUP BY here. Each row the joins produce is one output row.
        query = query + "p.obs_pago AS Observaciones "

        query = query + "FROM Pagos AS p, "
        query = query + "Proveedores AS pro, "
        query = query + "Tipos_Pagos AS tp "

        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "
        ' idProveedor is required here. A value of 0 matches only payments whose supplier id is 0.
        query = query + "AND p.fk_id_proveedor = " & idProveedor & " "

        If strSoloPagosSinEnlazar = "True" Then
            query = query + "AND p.id_pago NOT IN "
            query = query + "(SELECT pcc.fk_id_pago FROM pagos_en_comprobantes_compras AS pcc) "
        End If

        If esCtaCte <> "" Then
            ' Same CBool conversion as in getPagosCaja_DataSet: True or False goes into the SQL,
            ' and text CBool cannot convert throws before any query runs.
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' An empty fechaDesde adds no date condition, and the list then covers every payment of
        ' the supplier.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' The comparison is strict. A payment stamped exactly 00:00:00 on fechaDesde is left
            ' out, while any later time that day is included.
            query = query + "AND (p.fec_pago > '" & fechaDesde & "') "
        End If

        ' The trailing space is harmless, because nothing more is appended after the ORDER BY.
        query = query + "ORDER BY p.fec_pago "

        dstPagos = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return dstPagos

    End Function

    ''' <summary>
    ''' Payment list for a grid. It has a constant unchecked "Selec." column, the padded number in
    ''' "Salida", and the total in "Importe", including cards and credit notes. "Imputado" is the
    ''' part applied to invoices and adjustments, and "A Cuentas" is the amount sent to imputation
    ''' accounts. A box filter and the zero-total filter are not used here, so zero payments do
    ''' appear.
    ''' </summary>
    Public Function getPagos_DataSet(esCtaCte As String, _
                                     Optional fechaDesde As String = "", _
                                     Optional fechaHasta As String = "", _
                                     Optional FiltroNroPago As String = "", _
                                     Optional FiltroProveedor As String = "" _
                                     ) As DataSet

        ' Holds the DataSet returned after the connection is closed.
        Dim dstPagos As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' The columns are ID, Selec., Fecha, Salida, Proveedor, Importe, Imputado, Saldo, A
        ' Cuentas, Observaciones and Usuario. None of the amounts takes a box condition.
        query = "SELECT "
        query = query + "p.id_pago AS ""ID"", "
        ' A constant boolean False gives every row an unchecked "Selec." value.
        query = query + "False AS ""Selec."", "
        query = query + "p.fec_pago AS ""Fecha"", "
        query = query + "tp.des_tipo_pago "
        query = query + "|| ' ' || "
        ' Pads the branch to 4 digits and the number to 8, so branch 3 and number 125 give
        ' "0003-00000125". repeat with a negative count gives an empty string, so values longer
        ' than that print unpadded.
        query = query + "(((repeat('0', 4 - length(text(p.nro_suc_pago))) || p.nro_suc_pago) "
        query = query + "|| '-' ||"
        ' A NULL branch or number makes text, length and repeat NULL as well, and the
        ' concatenation then turns the whole of Salida into NULL.
        query = query + "repeat('0', 8 - length(text(p.nro_pago)))) || p.nro_pago) "
        query = query + "AS ""Salida"", "

        query = query + "pro.raz_soc_proveedor AS ""Proveedor"", "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        'TARJETA DE CREDITO
        query = query + " + "

        ' Card amounts are part of this total, as in the per-supplier totals above.
        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"


        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        'nota de credito

        query = query + " + "
        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"
        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        ' Importe here has the same ten terms as in getPagosConSaldo_x_Proveedor_DataSet, credit
        ' notes and their special-regime amounts included.
        query = query + " As ""Importe"", "

        ' "Imputado" adds invoice and adjustment applications, each kept at 0 by Coalesce when
        ' absent.
        query = query + "Coalesce( "
        query = query + "(SELECT SUM(pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM pagos_en_comprobantes_compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ", 0 ) "

        query = query + "+ "

        query = query + "Coalesce( "
        query = query + "(SELECT SUM(paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM pagos_en_ajustes_cuenta_corriente_proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ", 0 ) "

        ' For example, 400 applied to invoices and 100 applied to adjustments give Imputado 500.
        ' No column in this query shows what is left of Importe after that.
        query = query + " As ""Imputado"", "

        'consulta para traer el importe saldo 
        query = query + "0.0 As ""Saldo"", "

        ' Sum of what this payment assigned to imputation accounts, or 0 when there is none.
        query = query + "Coalesce("
        query = query + "(SELECT SUM(cipp.imp_cuenta_imputacion_pago_x_pago) "
        query = query + "FROM cuentas_imputacion_pagos_x_pagos AS cipp "
        query = query + "WHERE cipp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        ' A Cuentas is shown beside Imputado but is not added to it or subtracted from Importe.
        query = query + " AS ""A Cuentas"", "

        query = query + "p.obs_pago AS ""Observaciones"", "
        query = query + "o.des_operario AS ""Usuario"" "

        ' The joins are the same four as in getPagosCaja_DataSet, listed in a different order. A
        ' payment whose supplier, operator or type row cannot be matched is left out.
        query = query + "FROM Pagos AS p, "
        query = query + "Proveedores AS pro, "
        query = query + "Operarios AS o, "
        query = query + "Tipos_Pagos AS tp "

        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_operario = o.id_operario "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "


        ' Same CBool conversion as elsewhere: True or False goes into the SQL, and unreadable text
        ' throws before the query runs.
        If esCtaCte <> "" Then
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        If FiltroProveedor <> "" Then
            FiltroProveedor = "%" & Replace(FiltroProveedor, "'", "''") & "%"
            ' Quotes are doubled as above, and the same pattern is matched against both the
            ' business name and the trade name.
            query = query + "AND ((pro.raz_soc_proveedor ILIKE '" & FiltroProveedor & "') "
            ' The two ILIKE tests are wrapped in their own parentheses so they act as one
            ' condition. AND binds tighter than OR, so without them a trade-name match would get
            ' past every other filter in the WHERE.
            query = query + "OR (pro.nom_fan_proveedor ILIKE '" & FiltroProveedor & "')) "
        End If

        If FiltroNroPago <> "" Then
            If util.esNumero(FiltroNroPago) Then
                ' FiltroNroPago goes into the SQL unquoted, so it is added only when util.esNumero
                ' accepts it. Any other text adds no condition.
                query = query + "AND (p.nro_pago = " & FiltroNroPago & ") "
            End If
        End If

        'agrego la fecha desde y hasta exacta de la consulta
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Same date handling as getPagosCaja_DataSet: both bounds are required and the last
            ' day runs to 23:59:59.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' The same ByVal overwrite as in getPagosCaja_DataSet applies, so the caller's strings
            ' are untouched. A fechaDesde later than fechaHasta makes BETWEEN match nothing.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            'para traer los pagos del dia de hoy tambien , y verlos en un DataGridView
            query = query + "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Only the date is sorted, so payments sharing a timestamp come back in no fixed order.
        query = query + "ORDER BY p.fec_pago"

        dstPagos = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return dstPagos

    End Function

    ''' <summary>
    ''' These getters run no query. They read the current row of the last result held by
    ''' conPostgreSQL, which each query method above replaces.
    ''' </summary>
    Public Function getid_pago() As Int64
        ' The field is returned through the Int64 return type. The row read is whatever row of the
        ' held result is current.
        Return conPostgreSQL.getCampo("id_pago")
    End Function

    ''' <summary>
    ''' Returned as String, straight from the field. The 4-digit padding added to Salida in
    ''' getPagos_DataSet is not applied here.
    ''' </summary>
    Public Function getnro_suc_pago() As String
        Return conPostgreSQL.getCampo("nro_suc_pago")
    End Function

    ''' <summary>
    ''' Returned as String, straight from the field. The 8-digit padding added to Salida in
    ''' getPagos_DataSet is not applied here.
    ''' </summary>
    Public Function getnro_pago() As String
        Return conPostgreSQL.getCampo("nro_pago")
    End Function

    ''' <summary>
    ''' Moves to the next row of that same result.
    ''' </summary>
    Public Function siguiente() As Boolean
        ' Forwards to conPostgreSQL.Siguiente on the result left by the most recent query method,
        ' and passes its Boolean back.
        Return conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' traerImportePagos_x_Proveedor_PorMes and traerImportePagos_x_Proveedor_HastaFecha make this
    ''' same check on conPostgreSQL directly before reading their sum.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Forwards to conPostgreSQL.Primero on the same held result. Like the getters, it runs no
    ''' query.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Reads TotalFilas from the held result and returns it as an Int64.
    ''' </summary>
    Public Function CantidadRegistros() As Int64
        Return conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Unapplied balances of one supplier's payments after fechaDesde. Here "Importe" is the
    ''' balance, meaning the total minus the parts applied to adjustments and purchase invoices, and
    ''' card amounts are included, as in the balance of getPagosConSaldo_x_Proveedor_DataSet. Only
    ''' balances above Global_dblRedondeo are returned.
    ''' </summary>
    Public Function getSaldosPagos_x_idProveedor_DesdeFecha_DataSet(idProveedor As Int64, fechaDesde As String, esCtaCte As String) As DataSet

        ' Holds the DataSet returned below. Its Importe column carries each payment's unapplied
        ' balance, not its total.
        Dim dstSaldoPagos As DataSet

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        'No muestro los pagos que se enlazaron en su totalidad , mayor a 0

        query = "SELECT "
        query = query + "p.id_pago AS ""ID"", "
        query = query + "p.fec_pago AS ""Fecha"", "
        query = query + "tp.des_tipo_pago "
        query = query + "|| ' ' || "
        ' Same 4 + 8 digit padding as in getPagos_DataSet.
        query = query + "(((repeat('0', 4 - length(text(p.nro_suc_pago))) || p.nro_suc_pago) "
        query = query + "|| '-' ||"
        query = query + "repeat('0', 8 - length(text(p.nro_pago)))) || p.nro_pago) "
        query = query + "AS ""Salida"", "

        query = query + "pro.raz_soc_proveedor AS ""Proveedor"", "

        'agrego los pagos en transf., cheques propios y propios y otros medios

        'efectivo
        query = query + "Coalesce("
        ' Retentions count as part of the balance, as they do in every total in this class.
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'deposito bancario

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'fin de deposito bancario

        'otro medio

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'transferencia bancaria 

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        'fin de transferencia bancaria

        query = query + " + "

        'cheque

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        'fin cheque

        query = query + " + "

        'tarjeta de credito
        query = query + "Coalesce("
        ' Cards take no box condition here, since this method has no box filter at all.
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago "
        query = query + ") ,0)"
        'fin tarjeta de credito

        query = query + " + "

        ' ABS applies to the summed own cheques, as above.
        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        'fin cheque propio


        'nota de credito

        query = query + " + "
        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "
        'fin de nota de credito


        query = query + " - "

        ' The applied parts are subtracted as one parenthesised group.
        query = query + "("
        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM Pagos_en_Ajustes_Cuenta_Corriente_Proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        ' Closes the group of applied parts, so both are subtracted together.
        query = query + ")"

        query = query + " AS ""Importe"", "

        query = query + "p.obs_pago AS ""Observaciones"" "

        query = query + "FROM Pagos AS p, "
        query = query + "Proveedores AS pro, "
        query = query + "Tipos_Pagos AS tp "

        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "

        ' idProveedor is an Int64 and goes into the SQL unquoted.
        query = query + "AND p.fk_id_proveedor = " & idProveedor & " "

        ' Same CBool conversion as in the other list methods: True or False is written into the
        ' SQL.
        If esCtaCte <> "" Then
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        ' The balance is repeated because WHERE cannot use the "Importe" alias. It must match the
        ' column term for term, card and credit notes included.
        query = query + "AND "
        query = query + "("

        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'fin de deposito bancario

        'otro medio de pago

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        'fin de otro medio de pago

        'transferencia bancaria

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        'fin de transferencia bancaria

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        'tarjeta de credito

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago "
        query = query + ") ,0)"

        'muestro tambien la nota de credito

        query = query + " + "

        query = query + "Coalesce("
        query = query + "("
        query = query + "(SELECT "
        query = query + "SUM(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "+ "
        query = query + "SUM(icc.porc_iva_item_comprobante_compra * "
        query = query + "(((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "+ "
        query = query + "(cc.porc_desc_comprobante_compra * "
        query = query + "((icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra) + ((icc.porc_desc_item_comprobante_compra * (icc.can_item_comprobante_compra * icc.imp_neto_item_comprobante_compra)) / 100)) "
        query = query + "/ 100) ) "
        query = query + "/ 100) "
        query = query + "+ "
        query = query + "(SUM(icc.can_item_comprobante_compra * icc.imp_int_item_comprobante_compra)) "
        query = query + "FROM Comprobantes_Compras AS cc, "
        query = query + "Items_Comprobantes_Compras AS icc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE icc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago) "
        query = query + ") * -1"
        query = query + ",0)"

        query = query + "+"

        query = query + "Coalesce( "
        query = query + "((SELECT SUM(recc.imp_regimen_especial_x_comprobante_compra) "
        query = query + "FROM regimenes_especiales_x_comprobantes_compras AS recc, "
        query = query + "Comprobantes_Compras AS cc, "
        query = query + "Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query + "WHERE recc.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_comprobante_compra = cc.id_comprobante_compra "
        query = query + "AND nccp.fk_id_pago = p.id_pago))"
        query = query + "* -1"
        query = query + ", 0 ) "

        query = query + " - "
        query = query + "("
        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (paccp.imp_pago_en_ajuste_cuenta_corriente_proveedor) "
        query = query + "FROM Pagos_en_Ajustes_Cuenta_Corriente_Proveedores AS paccp "
        query = query + "WHERE paccp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT "
        query = query + "SUM (pcc.imp_pago_en_comprobante_compra) "
        query = query + "FROM Pagos_en_Comprobantes_Compras AS pcc "
        query = query + "WHERE pcc.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        ' Closes the parenthesis opened after AND, so the tolerance test below compares the whole
        ' balance.
        query = query + ")"

        ' The tolerance is written into the SQL as invariant-culture text. Balances equal to or
        ' below it are hidden.
        query = query + " > " & Global_dblRedondeo.ToString(System.Globalization.CultureInfo.InvariantCulture) & " "

        ' This condition follows the tolerance test. That test ends with a trailing space, which
        ' keeps the AND here separate from the number.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' Strict comparison, as in getPagos_x_idProveedor_DesdeFecha_DataSet: a payment at
            ' exactly 00:00:00 on fechaDesde is left out.
            query = query + "AND (p.fec_pago > '" & fechaDesde & "') "
        End If


        ' Only the date is sorted, so payments with the same timestamp come back in no fixed
        ' order.
        query = query + "ORDER BY p.fec_pago"

        dstSaldoPagos = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

        Return dstSaldoPagos

    End Function

    ''' <summary>
    ''' Total of all payments in a date range, returned as a Double. Both dates must be given for a
    ''' date filter; otherwise every payment is summed. Card amounts are included; credit notes and
    ''' special-regime amounts are not.
    ''' </summary>
    Public Function getEstadisticaEgresosPorDia(esCtaCte As String, fechaDesde As String, fechaHasta As String) As Double

        ' No local variable holds the result. The value goes straight from getCampo through
        ' obtenerNumeroNoNulo to the caller.
        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' One SUM over all matching payments. With no match it is a single NULL, which
        ' obtenerNumeroNoNulo receives.
        query = "SELECT SUM("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(rg.imp_retencion) "
        query = query + "FROM "
        query = query + "retenciones_ganancias AS rg "
        query = query + "WHERE rg.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(emp.imp_efectivo_medio_de_pago * emp.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Medio_de_Pago AS emp, "
        query = query + "Efectivo_Medio_De_Pago_en_Pagos AS empp "
        query = query + "WHERE "
        query = query + "emp.id_efectivo_medio_de_pago = empp.fk_id_efectivo_medio_de_pago "
        query = query + "AND empp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(edb.imp_efectivo_deposito_bancario * edb.imp_equivalente_peso) "
        query = query + "FROM "
        query = query + "Efectivo_Deposito_Bancario AS edb, "
        query = query + "Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query + "WHERE "
        query = query + "edb.id_efectivo_deposito_bancario = edbp.fk_id_efectivo_deposito_bancario "
        query = query + "AND edbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(omp.imp_otro_medio_de_pago) "
        query = query + "FROM "
        query = query + "Otro_Medio_de_Pago AS omp, "
        query = query + "Otro_Medio_De_Pago_en_Pagos AS ompp "
        query = query + "WHERE "
        query = query + "omp.id_otro_medio_de_pago = ompp.fk_id_otro_medio_de_pago "
        query = query + "AND ompp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query = query + "FROM "
        query = query + "Movimientos_Cuentas_Bancarias AS mcb, "
        query = query + "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query = query + "WHERE "
        query = query + "mcb.id_movimiento_cuenta_bancaria = mcbp.fk_id_movimiento_cuenta_bancaria "
        query = query + "AND mcbp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(tcpp.imp_tarjeta_credito_propia_en_pago) "
        query = query + "FROM "
        query = query + "tarjetas_creditos_propias_en_pagos AS tcpp "
        query = query + "WHERE tcpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "Coalesce("
        query = query + "(SELECT SUM(c.imp_cheque) "
        query = query + "FROM "
        query = query + "Cheques AS c, "
        query = query + "Cheques_en_Pagos AS cp "
        query = query + "WHERE "
        query = query + "c.id_cheque = cp.fk_id_cheque "
        query = query + "AND cp.fk_id_pago = p.id_pago) "
        query = query + ",0)"

        query = query + " + "

        query = query + "ABS("
        query = query + "Coalesce("
        query = query + "(SELECT SUM(chp.imp_cheque_propio) "
        query = query + "FROM "
        query = query + "Cheques_Propios AS chp, "
        query = query + "Cheques_Propios_en_Pagos AS cpp "
        query = query + "WHERE "
        query = query + "chp.id_cheque_propio = cpp.fk_id_cheque_propio "
        query = query + "AND cpp.fk_id_pago = p.id_pago) "
        query = query + ",0)"
        query = query + ")"

        ' Closes the outer SUM. The alias is double-quoted and keeps its capital I, unlike the
        ' unquoted alias in traerImportePagos_x_Proveedor_HastaFecha.
        query = query + ") "
        query = query + " As ""Importe"" "

        query = query + "FROM Pagos AS p, "
        query = query + "Proveedores AS pro, "
        query = query + "tipos_pagos AS tp "
        query = query + "WHERE p.fk_id_proveedor = pro.id_proveedor "
        query = query + "AND p.fk_id_tipo_pago = tp.id_tipo_pago "

        ' Same CBool conversion as elsewhere: True or False goes into the SQL, and unreadable text
        ' throws first.
        If esCtaCte <> "" Then
            query = query + "AND tp.es_ctacte = " & CBool(esCtaCte) & " "
        End If

        'agrego la fecha desde y hasta exacta de la consulta
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' Both bounds are ByVal copies, so the caller's strings stay as given. If fechaDesde
            ' is later than fechaHasta, BETWEEN matches no payment and the sum is NULL.
            query = query + "AND (p.fec_pago BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' The connection is closed before Importe is read. Unlike the other two scalar methods,
        ' there is no estaVacio check, so the value goes straight to obtenerNumeroNoNulo.
        conPostgreSQL.closeConection()

        Return util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))

    End Function


End Class
