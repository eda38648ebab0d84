''' <summary>
''' Builds SQL text for credit card coupon movements and runs it through the conPostgreSQL
''' connection. The movements are linked to receipts, payments, fund movements, cash boxes and bank
''' accounts. Each query method creates a new connection object, opens it, assembles the statement
''' in the query field by appending fragments, executes it and closes the connection. It returns a
''' DataSet, a summed amount, a Boolean or a single field. Optional filters become extra AND clauses
''' only when their parameter is non-empty or non-zero. The cursor helpers run no query and act on
''' the connection object that the most recent query method created, so one of those methods must be
''' called first.
''' </summary>
Public Class clsMovimientos_Tarjeta_Credito

    ''' <summary>
    ''' Used only by the summing methods to turn the fetched SUM field into a Double.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' SQL text of the statement being built. Every query method resets it with a plain assignment
    ''' before appending, so no text carries over from an earlier call.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Returns the highest movement id as text. The field is read after closeConection, so the
    ''' value comes from the result that consultas left in the connection object. On an empty table
    ''' MAX yields NULL, and what comes back is then up to getCampo.
    ''' </summary>
    Public Function MaximoValor() As String

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT MAX(id_movimiento_tarjeta_credito) AS idMovimiento_tarjeta_credito FROM Movimientos_Tarjeta_Credito"
        conPostgreSQL.consultas(Me.query)
        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idMovimiento_tarjeta_credito")
    End Function
    ''' <summary>
    ''' Lists movements for display with card name, origin text and cash box, ordered by id. The
    ''' Long parameters default to Nothing, which for Long is 0, so an id of 0 means no filter.
    ''' Empty strings likewise skip their filter.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_DataSet(Optional ByVal fechaDesde As String = "", _
                                                         Optional ByVal fechaHasta As String = "", _
                                                         Optional ByVal idTarjeta As Long = Nothing, _
                                                         Optional ByVal strEstado As String = "", _
                                                         Optional ByVal idCaja As Long = Nothing _
                                                         ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        ' The constant False gives every row a Boolean column named Selec. that starts as False in
        ' the returned table.
        Me.query &= "False AS ""Selec."", "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "tc.des_tarjeta_credito AS ""Tarjeta"", "
        ' Origen joins two scalar subqueries with ||: the receipt description and the income fund
        ' movement description. Each is wrapped in Coalesce(..., '') because in PostgreSQL || with
        ' NULL yields NULL. A movement linked only to a receipt therefore still shows its receipt
        ' text. Each subquery must return at most one row or PostgreSQL raises an error, so a
        ' movement is expected to sit in at most one receipt and one income fund movement.
        Me.query &= "Coalesce("
        ' The receipt part reads as receipt date, receipt type, branch, '-', number, then client
        ' name. For branch 1 and number 25 the middle reads '1-25'.
        Me.query &= "(SELECT to_char(r.fec_recibo,'dd/mm/yyyy') "
        Me.query &= "|| ' '  || "
        Me.query &= "tr.des_tipo_recibo "
        Me.query &= "|| ' '  || "
        Me.query &= "r.nro_suc_recibo "
        Me.query &= "|| '-'  || "
        Me.query &= "r.nro_recibo "
        Me.query &= "|| ' '  || "
        Me.query &= "cl.raz_soc_cliente "
        Me.query &= "FROM Clientes AS cl, "
        Me.query &= "movimientos_tarjeta_credito_en_recibos AS mtcr, "
        Me.query &= "Tipos_Recibos AS tr, "
        Me.query &= "Recibos AS r "
        Me.query &= "WHERE mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtcr.fk_id_recibo = r.id_recibo "
        Me.query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        Me.query &= "AND r.fk_id_cliente = cl.id_cliente) "
        Me.query &= ", '') "
        Me.query &= "|| "
        Me.query &= "Coalesce("
        Me.query &= "(SELECT to_char(mf.fec_movimiento_fondo,'dd/mm/yyyy') || ' - '  || mf.des_movimiento_fondo "
        Me.query &= "FROM Movimientos_Fondos AS mf, "
        Me.query &= "movimientos_tarjeta_credito_en_movimientos_fondos AS mtcmf "
        Me.query &= "WHERE mtcmf.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        ' Only income fund movements count as origin. A link to an outgoing fund movement leaves
        ' this part empty.
        Me.query &= "AND mf.es_ingreso = True "
        Me.query &= "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo) "
        Me.query &= ", '') "
        Me.query &= "AS ""Origen"", "
        ' Caja repeats the Origen pattern: the box stored on the receipt link, followed by the box
        ' stored on the fund movement link, each defaulting to '' so a missing link does not blank
        ' the whole column.
        Me.query &= "Coalesce("
        Me.query &= "(SELECT c.des_caja "
        Me.query &= "FROM movimientos_tarjeta_credito_en_recibos AS mtcr, "
        Me.query &= "Cajas AS c "
        Me.query &= "WHERE mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtcr.fk_id_caja = c.id_caja) "
        Me.query &= ", '') "
        Me.query &= "|| "
        Me.query &= "Coalesce("
        ' As in Origen, only the income fund movement gives the box the coupon came in to.
        Me.query &= "(SELECT c.des_caja "
        Me.query &= "FROM movimientos_tarjeta_credito_en_movimientos_fondos AS mtcmf, "
        Me.query &= "Movimientos_Fondos AS mf, "
        Me.query &= "Cajas AS c "
        Me.query &= "WHERE mtcmf.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtcmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        Me.query &= "AND mf.es_ingreso = True "
        Me.query &= "AND mtcmf.fk_id_caja = c.id_caja) "
        Me.query &= ", '') "
        Me.query &= "AS ""Caja"", "
        Me.query &= "mtc.estado_movimiento_tarjeta_credito AS ""Estado"", "
        Me.query &= "mtc.fec_dep_movimiento_tarjeta_credito AS ""Depositado"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"" "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc, "
        Me.query &= "Tarjetas_Credito AS tc "
        Me.query &= "WHERE mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "

        ' The range applies only when both bounds are given; a single bound is ignored. CDate
        ' parses the text with the current culture. The bounds are then widened to whole days, so
        ' day D becomes 'D 00:00:00' to 'D 23:59:59', both included by BETWEEN.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' Keeps a movement when either link table records this box. The fund movement branch here
        ' does not check es_ingreso, unlike the Caja column.
        If idCaja <> Nothing Then
            Me.query &= "AND "
            Me.query &= "( "
            Me.query &= "mtc.id_movimiento_tarjeta_credito IN "
            Me.query &= "(SELECT mtcmf.fk_id_movimiento_tarjeta_credito "
            Me.query &= "FROM movimientos_tarjeta_credito_en_movimientos_fondos AS mtcmf "
            Me.query &= "WHERE mtcmf.fk_id_caja = " & idCaja & ") "
            Me.query &= "OR "
            Me.query &= "mtc.id_movimiento_tarjeta_credito IN "
            Me.query &= "(SELECT mtcr.fk_id_movimiento_tarjeta_credito "
            Me.query &= "FROM movimientos_tarjeta_credito_en_recibos AS mtcr "
            Me.query &= "WHERE mtcr.fk_id_caja = " & idCaja & ") "
            Me.query &= ") "
        End If

        If strEstado <> "" Then
            ' Single quotes are doubled so that a state containing an apostrophe stays inside the
            ' SQL literal.
            Me.query &= "AND mtc.estado_movimiento_tarjeta_credito = '" & strEstado.Replace("'", "''") & "' "
        End If

        ' 0 (Nothing) means movements of every card.
        If idTarjeta <> Nothing Then
            Me.query &= "AND mtc.fk_id_tarjeta_credito = " & idTarjeta & " "
        End If

        Me.query &= "ORDER BY mtc.id_movimiento_tarjeta_credito "


        ' The DataSet is taken while the connection is still open, and it becomes the function's
        ' return value.
        getMovimientosTarjetaCredito_DataSet = conPostgreSQL.consultas_DataSet(Me.query)

        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Lists movements deposited to one bank account, with card name, ordered by deposit date. The
    ''' account condition is always added, even for 0, so 0 matches only rows linked to account 0.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Long, _
                                                                            ByVal fechaDesde As String, _
                                                                            ByVal strVisado As String _
                                                                            ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"", "
        Me.query &= "tc.des_tarjeta_credito AS ""Tarjeta"", "
        Me.query &= "mtc.estado_movimiento_tarjeta_credito AS ""Estado"", "
        Me.query &= "mtc.fec_dep_movimiento_tarjeta_credito AS ""Depositado"" "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc, "
        Me.query &= "movimientos_tarjeta_credito_a_cuentas_bancarias AS mtccb, "
        Me.query &= "Tarjetas_Credito AS tc "
        Me.query &= "WHERE mtccb.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "

        ' Lower bound only, on the deposit date rather than the movement date, from the start of
        ' the given day. A row with no deposit date fails >= in SQL, so a date combined with 'NO
        ' VISADOS' returns no rows.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_dep_movimiento_tarjeta_credito >= '" & fechaDesde & "') "
        End If
        If strVisado <> "" Then
            ' Only the exact texts 'VISADOS' and 'NO VISADOS' add a condition, checking whether a
            ' deposit date is set. Any other non-empty value filters nothing.
            Select Case strVisado
                Case "VISADOS"
                    Me.query &= "AND (mtc.fec_dep_movimiento_tarjeta_credito IS NOT NULL) "
                Case "NO VISADOS"
                    Me.query &= "AND (mtc.fec_dep_movimiento_tarjeta_credito IS NULL) "
            End Select
        End If

        ' In PostgreSQL an ascending sort puts rows without a deposit date last.
        Me.query &= "ORDER BY mtc.fec_dep_movimiento_tarjeta_credito "

        getMovimientosTarjetaCredito_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Sums the amounts of movements linked to bank accounts whose deposit date falls before the
    ''' given day.
    ''' </summary>
    Public Function traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha(ByVal idCuentaBancaria As Long, _
                                                                            Optional ByVal fechaHasta As String = "", _
                                                                            Optional ByVal strVisado As String = "" _
                                                                            ) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "SUM(mtc.imp_movimiento_tarjeta_credito) "
        Me.query &= "AS ""Importe"" "
        Me.query &= "FROM Movimientos_Tarjeta_Credito AS mtc, "
        Me.query &= "movimientos_tarjeta_credito_a_cuentas_bancarias AS mtccb "
        Me.query &= "WHERE mtccb.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "

        ' 0 sums over every account instead of one.
        If idCuentaBancaria <> Nothing Then
            Me.query &= "AND mtccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If
        If fechaHasta <> "" Then
            ' '<' against midnight at the start of the day leaves that whole day out. For day D,
            ' only deposits up to the end of the previous day count. Rows without a deposit date
            ' never pass this comparison.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_dep_movimiento_tarjeta_credito < '" & fechaHasta & "') "
        End If

        ' SUM always yields one row, holding NULL when nothing matches, so the else branch is only
        ' a fallback. Turning that NULL into a number is left to util.obtenerNumeroNoNulo.
        conPostgreSQL.consultas(Me.query)
        If Not conPostgreSQL.estaVacio() Then
            traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteCuponesDepositados_x_idCuentaBancaria_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Deletes movements that appear in none of the receipt, bank account or fund movement link
    ''' tables, and returns whatever eliminacion reports. Movimientos_Tarjeta_Credito_en_Pagos is
    ''' not consulted here. If any of these subqueries returns a NULL id, NOT IN is unknown for
    ''' every row and nothing is deleted.
    ''' </summary>
    Public Function eliminarMovimientosTarjetaCredito_sin_enlazar() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "DELETE "
        Me.query &= "FROM Movimientos_Tarjeta_Credito  "
        Me.query &= "WHERE id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM movimientos_tarjeta_credito_en_recibos) "
        Me.query &= "AND id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM movimientos_tarjeta_credito_a_cuentas_bancarias) "
        Me.query &= "AND id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM movimientos_tarjeta_credito_en_movimientos_fondos) "
        eliminarMovimientosTarjetaCredito_sin_enlazar = conPostgreSQL.eliminacion(Me.query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads a column with exactly this name from the current row of the result held by the
    ''' connection object. A preceding query must have produced such a column.
    ''' </summary>
    Public Function getid_movimiento_tarjeta_credito() As Long
        getid_movimiento_tarjeta_credito = conPostgreSQL.getCampo("id_movimiento_tarjeta_credito")
    End Function
    ''' <summary>
    ''' Moves through the rows held by the last created connection object; primero rewinds to the
    ''' first row.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente()
    End Function
    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio()
    End Function
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub
    ''' <summary>
    ''' Row count of the result held by the last created connection object.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function
    ''' <summary>
    ''' Sums one card's movements that are linked to payments, up to midnight at the start of the
    ''' given day inclusive; with no date it sums all of them. A movement linked to two payments is
    ''' summed twice because of the join.
    ''' </summary>
    Public Function traerImporteMovimientosTarjetaCredito_en_Pagos_HastaFecha(ByVal idTarjetaCredito As Long, _
                                                         Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "SUM(mtc.imp_movimiento_tarjeta_credito) "
        Me.query &= "AS Importe "
        Me.query &= "FROM Movimientos_Tarjeta_Credito AS mtc, "
        Me.query &= "Movimientos_Tarjeta_Credito_en_Pagos AS mtcp "
        Me.query &= "WHERE mtcp.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = " & idTarjetaCredito & " "
        If fechaHasta <> "" Then
            ' The cutoff is D 00:00:00 with <=. This is the same instant the payment listing uses
            ' with >, so the two split the card's payment movements without overlap.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito <= '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(Me.query)
        If Not conPostgreSQL.estaVacio() Then
            traerImporteMovimientosTarjetaCredito_en_Pagos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientosTarjetaCredito_en_Pagos_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same sum as the payment version, but over movements linked to receipts. A movement in two
    ''' receipts is also summed twice.
    ''' </summary>
    Public Function traerImporteMovimientosTarjetaCredito_en_Recibos_HastaFecha(ByVal idTarjetaCredito As Long, _
                                                             Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "SUM(mtc.imp_movimiento_tarjeta_credito) "
        Me.query &= "AS Importe "
        Me.query &= "FROM Movimientos_Tarjeta_Credito AS mtc, "
        Me.query &= "Movimientos_Tarjeta_Credito_en_Recibos AS mtcr "
        Me.query &= "WHERE mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = " & idTarjetaCredito & " "
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito <= '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(Me.query)
        If Not conPostgreSQL.estaVacio() Then
            traerImporteMovimientosTarjetaCredito_en_Recibos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientosTarjetaCredito_en_Recibos_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Sums one card's movements that are in neither receipts nor payments, up to the cutoff. The
    ''' parameter named idCuentaBancaria is compared with fk_id_tarjeta_credito, so callers must
    ''' pass a card id.
    ''' </summary>
    Public Function traerImporteMovimientosTarjetaCredito_HastaFecha(ByVal idCuentaBancaria As Long, _
                                                                             Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "SUM(mtc.imp_movimiento_tarjeta_credito) "
        Me.query &= "AS Importe "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc "
        Me.query &= "WHERE mtc.fk_id_tarjeta_credito = " & idCuentaBancaria & " "
        Me.query &= "AND mtc.id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM Movimientos_Tarjeta_Credito_en_Recibos) "
        Me.query &= "AND mtc.id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM Movimientos_Tarjeta_Credito_en_Pagos) "
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito <= '" & fechaHasta & "') "
        End If
        conPostgreSQL.consultas(Me.query)
        If Not conPostgreSQL.estaVacio() Then
            traerImporteMovimientosTarjetaCredito_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientosTarjetaCredito_HastaFecha = 0
        End If
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Lists one card's movements used in receipts, with the client name, strictly after midnight
    ''' at the start of the given day, ordered by movement date. Against the receipt sum this gives
    ''' a balance-then-detail split at the same instant.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_en_Recibos_x_idTarjetaCredito_DesdeFecha_DataSet(ByVal idTarjetaCredito As Long, _
                                                                                                  ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"", "
        Me.query &= "c.raz_soc_cliente AS ""Cliente"""
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc, "
        Me.query &= "Movimientos_Tarjeta_Credito_en_Recibos AS mtcr, "
        Me.query &= "Recibos AS r, "
        Me.query &= "Clientes AS c "
        Me.query &= "WHERE mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtcr.fk_id_recibo = r.id_recibo "
        Me.query &= "AND r.fk_id_cliente = c.id_cliente "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = " & idTarjetaCredito & " "
        ' An empty date lists every receipt movement of the card.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito > '" & fechaDesde & "') "
        End If
        Me.query &= "ORDER BY mtc.fec_movimiento_tarjeta_credito "
        getMovimientosTarjetaCredito_en_Recibos_x_idTarjetaCredito_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Payment counterpart of the receipt listing, joining through Pagos to the supplier.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_en_Pagos_x_idTarjetaCredito_DesdeFecha_DataSet(ByVal idTarjetaCredito As Long, _
                                                                                                  ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"", "
        ' This column has no alias, so the DataSet column is named raz_soc_proveedor.
        Me.query &= "pro.raz_soc_proveedor "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc, "
        Me.query &= "Movimientos_Tarjeta_Credito_en_Pagos AS mtcp, "
        Me.query &= "Pagos AS p, "
        Me.query &= "Proveedores AS pro "
        Me.query &= "WHERE mtcp.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtcp.fk_id_pago = p.id_pago "
        Me.query &= "AND p.fk_id_proveedor = pro.id_proveedor "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = " & idTarjetaCredito & " "
        ' Strictly after D 00:00:00, so a movement stamped exactly at that midnight is counted by
        ' the sum rather than listed here.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito > '" & fechaDesde & "') "
        End If
        Me.query &= "ORDER BY mtc.fec_movimiento_tarjeta_credito "
        getMovimientosTarjetaCredito_en_Pagos_x_idTarjetaCredito_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Lists one card's movements that are in neither receipts nor payments, after the cutoff. It
    ''' pairs with traerImporteMovimientosTarjetaCredito_HastaFecha, which sums the same set up to
    ''' that instant.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_x_idTarjetaCredito_DesdeFecha_DataSet(ByVal idTarjetaCredito As Long, _
                                                                                       ByVal fechaDesde As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"" "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc "
        Me.query &= "WHERE mtc.fk_id_tarjeta_credito = " & idTarjetaCredito & " "
        Me.query &= "AND mtc.id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM Movimientos_Tarjeta_Credito_en_Recibos) "
        Me.query &= "AND mtc.id_movimiento_tarjeta_credito "
        Me.query &= "NOT IN (SELECT fk_id_movimiento_tarjeta_credito FROM Movimientos_Tarjeta_Credito_en_Pagos) "
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_movimiento_tarjeta_credito > '" & fechaDesde & "') "
        End If
        Me.query &= "ORDER BY mtc.fec_movimiento_tarjeta_credito "
        getMovimientosTarjetaCredito_x_idTarjetaCredito_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Lists one account's deposited movements, with card name and state, ordered by deposit date.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Long, _
                                                                            ByVal fechaDesde As String, _
                                                                            ByVal fechaHasta As String _
                                                                            ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"", "
        Me.query &= "tc.des_tarjeta_credito AS ""Tarjeta"", "
        Me.query &= "mtc.estado_movimiento_tarjeta_credito AS ""Estado"", "
        Me.query &= "mtc.fec_dep_movimiento_tarjeta_credito AS ""Depositado"" "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc, "
        Me.query &= "movimientos_tarjeta_credito_a_cuentas_bancarias AS mtccb, "
        Me.query &= "Tarjetas_Credito AS tc "
        Me.query &= "WHERE mtccb.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "

        ' Both bounds are needed; otherwise every movement of the account is returned. The range
        ' runs over whole days of the deposit date, from 00:00:00 of the first day to 23:59:59 of
        ' the last, inclusive.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            Me.query &= "AND (mtc.fec_dep_movimiento_tarjeta_credito BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        Me.query &= "ORDER BY mtc.fec_dep_movimiento_tarjeta_credito "

        getMovimientosTarjetaCredito_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Overload of the listing above without the strVisado argument, so rows are never filtered by
    ''' whether a deposit date is set.
    ''' </summary>
    Public Function getMovimientosTarjetaCredito_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Long, _
                                                                            ByVal fechaDesde As String _
                                                                            ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query &= "mtc.id_movimiento_tarjeta_credito AS ""ID"", "
        Me.query &= "mtc.nro_movimiento_tarjeta_credito AS ""Número"", "
        Me.query &= "mtc.fec_movimiento_tarjeta_credito AS ""Fecha"", "
        Me.query &= "mtc.imp_movimiento_tarjeta_credito AS ""Importe"", "
        Me.query &= "mtc.obs_movimiento_tarjeta_credito AS ""Observaciones"", "
        Me.query &= "tc.des_tarjeta_credito AS ""Tarjeta"", "
        Me.query &= "mtc.estado_movimiento_tarjeta_credito AS ""Estado"", "
        Me.query &= "mtc.fec_dep_movimiento_tarjeta_credito AS ""Depositado"" "
        Me.query &= "FROM movimientos_tarjeta_credito AS mtc, "
        Me.query &= "movimientos_tarjeta_credito_a_cuentas_bancarias AS mtccb, "
        Me.query &= "Tarjetas_Credito AS tc "
        Me.query &= "WHERE mtccb.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        Me.query &= "AND mtccb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        Me.query &= "AND mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "

        ' With a date, rows lacking a deposit date drop out, because NULL >= a value is not true
        ' in SQL.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            Me.query &= "AND (mtc.fec_dep_movimiento_tarjeta_credito >= '" & fechaDesde & "') "
        End If

        Me.query &= "ORDER BY mtc.fec_dep_movimiento_tarjeta_credito "

        getMovimientosTarjetaCredito_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(Me.query)
        conPostgreSQL.closeConection()

    End Function


End Class
