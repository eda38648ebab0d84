' Reads bank-account movements from PostgreSQL, either as grids (DataSet) or as summed amounts
' (Double). Each SQL statement is built as text from optional filters: account, date bounds, visa
' status, fund-movement direction and free text. Every query method replaces the shared
' conPostgreSQL object with a new connection, opens it, runs one statement and closes it. Because
' of that, the navigation methods (siguiente, primero, estaVacio, CantidadRegistros,
' getid_movimiento_cuenta_bancaria) act on whatever result that object last loaded, so they only
' make sense after a query method has run. Movements are handled in four groups, each with its own
' list and total methods: those linked to receipts, those linked to payments, those linked to fund
' movements, and those with no such link.
Imports ClasesConexionGestionIntegral

''' <summary>
''' Keeps no row data of its own. Results live either in the shared conPostgreSQL object, for
''' methods that call consultas, or in the DataSet handed back to the caller.
''' </summary>
Public Class clsMovimientos_Cuentas_Bancarias

    ''' <summary>
    ''' Used only by the total methods. It passes the Importe field of the single SUM row through
    ''' obtenerNumeroNoNulo, whose result becomes the Double return value.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Shared SQL buffer. Every method starts it with a plain "=" assignment, which discards the
    ''' previous call's text; every later "+=" or "&amp;=" appends to that fresh start, so the first
    ''' assignment must stay an assignment.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Returns the highest movement id as text. MAX without GROUP BY always yields exactly one row;
    ''' that row holds NULL when the table has no movements, and the String conversion of that value
    ''' is left to getCampo.
    ''' </summary>
    Public Function MaximoValor() As String

        ' A new connection object takes the place of the shared one. From here on, the navigation
        ' methods of this class see this query's result instead of any earlier one.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(id_movimiento_cuenta_bancaria) AS idMovimiento_cuenta_bancaria FROM Movimientos_Cuentas_Bancarias"

        ' consultas keeps the result inside conPostgreSQL instead of returning it, which is why
        ' the field is read from the connection object afterwards.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The field is read after closeConection. This order depends on clsConectarPostgreSQL
        ' keeping the loaded result readable once the connection is closed; moving the read above
        ' the close would not change the value returned.
        Return conPostgreSQL.getCampo("idMovimiento_cuenta_bancaria")

    End Function

    ''' <summary>
    ''' General movement grid across accounts, joined to the account and its bank. Each optional
    ''' parameter adds one condition only when it differs from its default, so a call with no
    ''' arguments returns every movement of every account, ordered by id. The filters are
    ''' cumulative: a given account, date range, visa state and text must all match together.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_DataSet(Optional ByVal Filtro As String = "", _
                                                   Optional ByVal idCuentaBancaria As Int64 = 0, _
                                                   Optional ByVal fechaDesde As String = "", _
                                                   Optional ByVal fechaHasta As String = "", _
                                                   Optional ByVal FiltroTipoFecha As String = "", _
                                                   Optional ByVal FiltroVisado As String = "") As DataSet

        ' Opening happens before the filters are parsed. A date string that CDate cannot read
        ' therefore throws after the connection was opened.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query += "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query += "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        ' The Cuenta column joins the account number and the bank name with " - ", so account 123
        ' at bank X reads "123 - X". In PostgreSQL, || gives NULL if either side is NULL, so the
        ' whole cell is then empty.
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco AS ""Cuenta"", "
        query += "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        ' The visa date is returned as dd/MM/yyyy text rather than as a date. to_char of NULL is
        ' NULL, so a movement that has not been visaed shows an empty Visado cell.
        query += "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Origen and Caja are constant empty-string columns. Every row carries them with '' and
        ' nothing in the query fills them.
        query += "'' AS ""Origen"", "
        query += "'' AS ""Caja"", "
        query += "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "
        ' Tables listed with commas and matched in WHERE behave as inner joins. A movement whose
        ' account row, or whose account's bank row, does not exist is left out of the grid.
        query += "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        ' Zero means no account filter. Any other Int64 is appended as its decimal text, for
        ' example 42 gives "AND mcb.fk_id_cuenta_bancaria = 42".
        If idCuentaBancaria <> 0 Then
            query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' Both bounds are needed; with only one of them filled in, no date condition is added at
        ' all. For a day D, the bounds become "D 00:00:00" and "D 23:59:59", and BETWEEN includes
        ' both ends, so whole days are covered. CDate parses with the current culture and throws
        ' on text it cannot read.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' FiltroTipoFecha picks which date column the range applies to. "TRANSFERENCIA" uses
            ' the movement date and "VISADO" uses the visa date. Any other value, including the
            ' empty default, adds no date condition even though both dates were already converted.
            Select Case FiltroTipoFecha
                Case "TRANSFERENCIA"
                    query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VISADO"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If

        If FiltroVisado <> "" Then
            Select Case FiltroVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
                Case "TODOS"
                    'no agrego filtro
            End Select
        End If

        If Filtro <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, and the text is
            ' wrapped in % for a substring match. For example, d'a becomes %d''a%. A % or _ typed
            ' by the user is not escaped and acts as a LIKE wildcard.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            ' The six ILIKE tests are OR'ed inside one outer pair of parentheses. Without that
            ' pair, AND would bind tighter than OR, and the account, date and visa filters would
            ' constrain only the first alternative. ILIKE ignores letter case.
            query &= "AND ((mcb.nro_movimiento_cuenta_bancaria ILIKE '" & Filtro & "') "
            query &= "or (mcb.obs_movimiento_cuenta_bancaria ILIKE '" & Filtro & "') "
            query &= "or (b.des_banco ILIKE '" & Filtro & "') "
            ' The amount is cast to text so the filter can match digits, for example "50" matches
            ' 150.00 and 50.25. The comparison uses PostgreSQL's text form of the number, not any
            ' display format.
            query &= "or (text(mcb.imp_movimiento_cuenta_bancaria) ILIKE '" & Filtro & "') "
            query &= "or (cb.nro_cuenta_bancaria ILIKE '" & Filtro & "') "
            query &= "or (cb.tipo_cuenta_bancaria ILIKE '" & Filtro & "')) "
        End If

        ' This grid is ordered by id. Most other lists here order by movement date instead.
        query &= "ORDER BY mcb.id_movimiento_cuenta_bancaria "

        ' consultas_DataSet hands its result back as a DataSet. The returned data does not depend
        ' on conPostgreSQL after closeConection, unlike the consultas-based methods.
        getMovimientos_Cuentas_Bancarias_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reads the id_movimiento_cuenta_bancaria column of the current row of whichever result
    ''' conPostgreSQL last loaded. It needs a prior query whose result has a column with exactly
    ''' that name.
    ''' </summary>
    Public Function getid_movimiento_cuenta_bancaria() As Int64
        Return conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria")
    End Function

    ''' <summary>
    ''' Moves the shared result to its next row and forwards the Boolean that Siguiente returns. The
    ''' result it acts on is set by the last query method called.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente
    End Function

    ''' <summary>
    ''' Forwards estaVacio for the last loaded result. After a new query method runs, it reflects
    ''' that query instead of any earlier one.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio
    End Function

    ''' <summary>
    ''' Moves back to the first row of the last loaded result, allowing a second pass with
    ''' siguiente.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Forwards TotalFilas of the last loaded result as Int64.
    ''' </summary>
    Public Function CantidadRegistros() As Int64
        Return conPostgreSQL.TotalFilas
    End Function

    ''' <summary>
    ''' Total of movements linked to payments. A zero account means all accounts. The date bound is
    ''' exclusive: a day D becomes "&lt; D 00:00:00", so movements on D itself are not counted. This
    ''' gives a running total up to the start of D, unlike the ConciliacionBancaria totals, which
    ''' include D.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_en_Pagos_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        ' The link table is inner-joined, so each link row contributes its movement's amount. A
        ' movement with two payment link rows is added twice, and an unlinked movement adds
        ' nothing.
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query &= "WHERE mcbp.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "

        ' Only "VISADOS" and "NO VISADOS" add a condition; any other text leaves both visaed and
        ' unvisaed movements in the sum.
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If idCuentaBancaria <> 0 Then
            query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        If fechaHasta <> "" Then
            ' Only the start of the given day is used. For day D, the condition becomes
            ' fec_movimiento_cuenta_bancaria < 'D 00:00:00', which also excludes movements timed
            ' at midnight of D.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria < '" & fechaHasta & "') "
        End If

        ' The SUM row is loaded into conPostgreSQL so it can be checked with estaVacio and read
        ' with getCampo.
        conPostgreSQL.consultas(query)

        ' SUM without GROUP BY always yields one row, holding NULL when nothing matched. That NULL
        ' goes through obtenerNumeroNoNulo; the 0.0 branch covers a result reported as empty.
        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_en_Pagos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_en_Pagos_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Receipt counterpart of the payment total above. It has the same optional account, exclusive
    ''' day bound and visa filter, but joins Movimientos_Cuenta_Bancaria_en_Recibos instead.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        ' As with payments, each receipt link row adds the movement's amount once, so a movement
        ' linked to two receipts counts twice.
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If idCuentaBancaria <> 0 Then
            query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        If fechaHasta <> "" Then
            ' Same exclusive bound as the payment total: the given day and everything after it is
            ' left out of the sum.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Total of movements linked to fund movements, optionally narrowed to income or expense fund
    ''' movements. Account, visa and the exclusive day bound behave as in the payment and receipt
    ''' totals.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_en_MovimientosFondos_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "", Optional ByVal strIngresoEgreso As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        ' The fund movement row is joined so its income and expense flags can be tested below. A
        ' link row pointing to a missing fund movement drops out of the sum.
        query &= "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If idCuentaBancaria <> 0 Then
            query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' "Ingreso" tests only es_ingreso and "Egreso" tests only es_egreso, so a row with both
        ' flags true matches either choice. Any other value, including "", adds no condition.
        ' These values are capitalized, while the visa filters use upper case, and callers must
        ' pass exactly these strings.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
        End Select

        If fechaHasta <> "" Then
            ' For day D, only movements strictly before "D 00:00:00" are summed.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_en_MovimientosFondos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_en_MovimientosFondos_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Total of movements that have no link row in any of the three link tables. The account is
    ''' optional, visa is filtered as elsewhere, and the day bound is exclusive.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        ' "WHERE 1=1" is always true, so every optional condition below can start with AND whether
        ' or not an earlier one was added.
        query &= "WHERE 1=1 "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If idCuentaBancaria <> 0 Then
            query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' The three NOT IN subqueries drop any movement that appears in the receipt, payment or
        ' fund-movement link tables. Adding this total to the three linked totals gives the
        ' overall account total only when every movement has at most one link row across all three
        ' tables.
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            ' Same exclusive bound as the other HastaFecha totals, so all four can be combined for
            ' one cut-off day.
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists the receipt-linked movements of one account from a day onward, each row carrying the
    ''' receipt id and the client name. The account is always applied, so zero matches only
    ''' movements whose account key is 0. An empty fechaDesde lists all dates, ordered by movement
    ''' date.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_Recibos_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                      ByVal fechaDesde As String, _
                                                                                                      ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "r.id_recibo AS ""ID"", "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        ' raz_soc_cliente keeps its table column name because it has no alias, unlike the quoted
        ' display names before it.
        query &= "c.raz_soc_cliente "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr, "
        query &= "Recibos AS r, "
        query &= "Clientes AS c "
        query &= "WHERE mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo "
        ' The chain movement → link → receipt → client is inner-joined throughout. A receipt
        ' without a matching client row hides its movements here, and a movement on several
        ' receipts appears once per receipt.
        query &= "AND r.fk_id_cliente = c.id_cliente "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaDesde <> "" Then
            ' The lower bound includes the whole starting day: for day D the condition is
            ' fec_movimiento_cuenta_bancaria >= 'D 00:00:00'.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_Recibos_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Payment counterpart of the receipt list above, with the payment id and the supplier name.
    ''' Account, visa filter and the inclusive start day work the same way.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_Pagos_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                    ByVal fechaDesde As String, _
                                                                                                    ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' This alias is not quoted, so PostgreSQL folds it to lower case and the column comes back
        ' as id, unlike the quoted "ID" of the receipt and fund lists. Número also comes before
        ' Tipo here, while the receipt DesdeFecha list puts Tipo first.
        query &= "p.id_pago AS ID, "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp, "
        query &= "Pagos AS p, "
        ' A movement linked to several payments appears once per payment, and a payment whose
        ' supplier row is missing is left out.
        query &= "Proveedores AS pro "
        query &= "WHERE mcbp.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbp.fk_id_pago = p.id_pago "
        query &= "AND p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_Pagos_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Fund-movement counterpart of the DesdeFecha lists. It adds the fund movement's description,
    ''' type, category and its two flags, and can be narrowed with strIngresoEgreso using the same
    ''' exact strings as the fund total.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_MovimientosFondos_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                        ByVal fechaDesde As String, _
                                                                                        ByVal strVisado As String, _
                                                                                        Optional ByVal strIngresoEgreso As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mf.id_movimiento_fondo AS ""ID"", "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "mf.des_movimiento_fondo, "
        query &= "mft.des_movimiento_fondo_tipo, "
        query &= "mfc.des_movimiento_fondo_categoria, "
        query &= "mf.es_ingreso, "
        query &= "mf.es_egreso "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf, "
        query &= "Movimientos_Fondos AS mf, "
        query &= "Movimientos_Fondos_Tipos AS mft, "
        query &= "Movimientos_Fondos_Categorias AS mfc "
        query &= "WHERE mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        ' The type and category are reached through the fund movement. Because the joins are inner
        ' joins, a fund movement without a type row, or a type without a category row, removes the
        ' bank movement from this list.
        query &= "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' An optional filter on the fund movement's direction. Any value other than "Ingreso" or
        ' "Egreso" lists both directions.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
        End Select

        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_MovimientosFondos_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists one account's movements that have no receipt, payment or fund-movement link, from a
    ''' given day onward. These are the rows the unlinked totals sum.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                           ByVal fechaDesde As String, _
                                                                                           ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "

        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        ' The account is always applied here, with no zero-means-all rule.
        query &= "WHERE mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        ' These are the same three exclusions as in the unlinked totals, so this list and those
        ' totals agree on which movements count as unlinked.
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "


        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' The starting day is inclusive, as in the other DesdeFecha lists.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Movements of all accounts, or of one account when IDCuentaBancaria is not zero, with bank
    ''' data and day and week columns. Rows are sorted by year and week rather than by id or exact
    ''' date. The movement date is shown under the name Vencimiento.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_EntreFecha_DataSet(ByVal fechaDesde As String, _
                                                                        ByVal fechaHasta As String, _
                                                                        ByVal strVisado As String, _
                                                                        Optional ByVal IDCuentaBancaria As Int64 = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Vencimiento"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        ' Dia is the day of the month, 1 to 31, taken from the movement date with date_part. For
        ' example, a movement on the 7th of any month yields 7.
        query &= "date_part('day'::text, mcb.fec_movimiento_cuenta_bancaria) AS ""Dia"", "
        ' Semana uses the same to_char expression as the second half of the sort key. The values
        ' shown therefore follow the row order within one ISO year.
        query &= "to_char(date_part('WEEK'::text, mcb.fec_movimiento_cuenta_bancaria),'00') AS ""Semana"", "

        query &= "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query &= "b.des_banco AS ""Banco"", "

        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Cuentas_Bancarias AS cb, "
        query &= "Bancos AS b "
        query &= "WHERE mcb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "
        ' Filtering on cb.id_cuenta_bancaria has the same effect as filtering on
        ' mcb.fk_id_cuenta_bancaria, because the join already equates the two.
        If IDCuentaBancaria <> 0 Then
            query &= "AND cb.id_cuenta_bancaria = " & IDCuentaBancaria & " "
        End If
        ' Both bounds are required; with only one of them filled in, every date is listed. The
        ' range runs from the start of the first day to 23:59:59 of the last.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY "
        ' Sorts by ISO year followed by the week-number text. to_char with '00' reserves a
        ' sign position, so week 5 becomes ' 05' and the key reads year, space, two digits. The
        ' zero padding keeps week 5 before week 12 in text order. Rows within the same week have
        ' no defined order.
        query &= "date_part('isoyear'::text, mcb.fec_movimiento_cuenta_bancaria) || to_char(date_part('WEEK'::text, mcb.fec_movimiento_cuenta_bancaria),'00') "

        getMovimientos_Cuentas_Bancarias_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists one account's receipt-linked movements between two days with client names. It takes no
    ''' visa filter, so visaed and unvisaed movements both appear.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_Recibos_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                      ByVal fechaDesde As String, _
                                                                                                      ByVal fechaHasta As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "r.id_recibo AS ""ID"", "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "c.raz_soc_cliente "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr, "
        query &= "Recibos AS r, "
        query &= "Clientes AS c "
        query &= "WHERE mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo "
        query &= "AND r.fk_id_cliente = c.id_cliente "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' Both dates are needed for a range; if either is empty, every date for the account is
        ' returned.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_Recibos_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Payment-linked movements of one account between two days, with supplier names, optionally
    ''' filtered by visa state. As in the other payment lists, the unquoted ID alias comes back as
    ''' id.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_Pagos_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                    ByVal fechaDesde As String, _
                                                                                                    ByVal fechaHasta As String, _
                                                                                                    ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_pago AS ID, "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp, "
        query &= "Pagos AS p, "
        query &= "Proveedores AS pro "
        query &= "WHERE mcbp.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbp.fk_id_pago = p.id_pago "
        query &= "AND p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' Both ends are inclusive whole days. A single day D is requested by passing D as both
        ' fechaDesde and fechaHasta.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_Pagos_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Fund-linked movements of one account between two days, with fund description, type, category
    ''' and flags. It takes optional visa and income/expense filters with the same exact strings as
    ''' the DesdeFecha version.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_MovimientosFondos_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                                ByVal fechaDesde As String, _
                                                                                                                ByVal fechaHasta As String, _
                                                                                                                ByVal strVisado As String, _
                                                                                                                Optional ByVal strIngresoEgreso As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mf.id_movimiento_fondo AS ""ID"", "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "

        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "mf.des_movimiento_fondo, "
        query &= "mft.des_movimiento_fondo_tipo, "
        query &= "mfc.des_movimiento_fondo_categoria, "
        query &= "mf.es_ingreso, "
        query &= "mf.es_egreso "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf, "
        query &= "Movimientos_Fondos AS mf, "
        query &= "Movimientos_Fondos_Tipos AS mft, "
        query &= "Movimientos_Fondos_Categorias AS mfc "
        query &= "WHERE mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' The direction filter is applied after the visa filter. Their order in the text makes no
        ' difference, because each is a separate ANDed condition.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
        End Select

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_MovimientosFondos_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Unlinked movements of one account between two days, optionally by visa state. These are the
    ''' rows excluded from all three linked lists.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                            ByVal fechaDesde As String, _
                                                                                            ByVal fechaHasta As String, _
                                                                                            ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "

        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        query &= "WHERE mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Receipt-linked movements of one account up to and including a day. The bound is "&lt;= D
    ''' 23:59:59", so the list includes day D, while the traerImporte HastaFecha totals stop before
    ''' D. An empty fechaHasta lists every date.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_Recibos_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                      ByVal fechaHasta As String, _
                                                                                                      ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "r.id_recibo AS ""ID"", "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "c.raz_soc_cliente "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr, "
        query &= "Recibos AS r, "
        query &= "Clientes AS c "
        query &= "WHERE mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo "
        query &= "AND r.fk_id_cliente = c.id_cliente "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaHasta <> "" Then
            ' For day D the cut-off is 'D 23:59:59', so every movement timed on D up to that
            ' second is included.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_Recibos_x_idCuentaBancaria_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Fund-linked movements of one account up to and including a day, with optional visa and
    ''' income/expense filters. The cut-off includes the given day, as in the other HastaFecha
    ''' lists.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_MovimientosFondos_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                                ByVal fechaHasta As String, _
                                                                                                                ByVal strVisado As String, _
                                                                                                                Optional ByVal strIngresoEgreso As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mf.id_movimiento_fondo AS ""ID"", "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "mf.des_movimiento_fondo, "
        query &= "mft.des_movimiento_fondo_tipo, "
        query &= "mfc.des_movimiento_fondo_categoria, "
        query &= "mf.es_ingreso, "
        query &= "mf.es_egreso "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf, "
        query &= "Movimientos_Fondos AS mf, "
        query &= "Movimientos_Fondos_Tipos AS mft, "
        query &= "Movimientos_Fondos_Categorias AS mfc "
        query &= "WHERE mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query &= "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
        End Select

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_MovimientosFondos_x_idCuentaBancaria_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Unlinked positive-amount movements of one account up to and including a day, optionally by
    ''' visa state.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_Ingresos_HastaFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                     ByVal fechaHasta As String, _
                                                                                                     ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "

        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        query &= "WHERE mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' Only amounts above zero are kept. The Egresos lists keep only amounts below zero, so a
        ' movement with amount 0 appears in neither.
        query &= "AND mcb.imp_movimiento_cuenta_bancaria > 0  "

        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' The day bound is inclusive, as in the other HastaFecha lists.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_Ingresos_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Unlinked negative-amount movements of one account between two days, optionally by visa
    ''' state. A movement of -10 qualifies, and one of 0 does not.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_Egresos_EntreFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                    ByVal fechaDesde As String, _
                                                                                                    ByVal fechaHasta As String, _
                                                                                                    ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "

        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        query &= "WHERE mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        query &= "AND mcb.imp_movimiento_cuenta_bancaria < 0  "

        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' Both bounds are needed; with only one of them, every date of the account's negative
        ' unlinked movements is listed.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_Egresos_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Payment-linked movements of one account up to and including a day, with supplier names and
    ''' an optional visa filter. The unquoted ID alias again comes back as id.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_en_Pagos_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                    ByVal fechaHasta As String, _
                                                                                                    ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_pago AS ID, "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""IDMov"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"", "
        query &= "pro.raz_soc_proveedor "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp, "
        query &= "Pagos AS p, "
        query &= "Proveedores AS pro "
        query &= "WHERE mcbp.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbp.fk_id_pago = p.id_pago "
        query &= "AND p.fk_id_proveedor = pro.id_proveedor "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_en_Pagos_x_idCuentaBancaria_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Unlinked negative-amount movements of one account up to and including a day. Together with
    ''' the Ingresos HastaFecha list, it covers every nonzero unlinked movement up to that day.
    ''' </summary>
    Public Function getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_Egresos_HastaFecha_DataSet(ByVal idCuentaBancaria As Int64, _
                                                                                                    ByVal fechaHasta As String, _
                                                                                                    ByVal strVisado As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "mcb.id_movimiento_cuenta_bancaria AS ""ID"", "
        query &= "mcb.nro_movimiento_cuenta_bancaria AS ""Número"", "
        query &= "mcb.tipo_movimiento_cuenta_bancaria AS ""Tipo"", "
        query &= "mcb.fec_movimiento_cuenta_bancaria AS ""Fecha"", "
        query &= "to_char(mcb.fec_visado_movimiento_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query &= "mcb.imp_movimiento_cuenta_bancaria AS ""Importe"", "
        query &= "mcb.obs_movimiento_cuenta_bancaria AS ""Observaciones"" "

        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "
        query &= "WHERE mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        query &= "AND mcb.imp_movimiento_cuenta_bancaria < 0  "

        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query &= "AND (mcb.fec_visado_movimiento_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query &= "ORDER BY mcb.fec_movimiento_cuenta_bancaria "

        getMovimientos_Cuentas_Bancarias_x_idCuentaBancaria_Egresos_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Receipt-linked total for one account up to and including a day, with no visa filter. Unlike
    ''' traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_HastaFecha, the given day is counted
    ''' here.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_ConciliacionBancaria_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE mcbr.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        ' The account is always applied, so zero matches only movements whose account key is 0,
        ' not all accounts.
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "


        If fechaHasta <> "" Then
            ' Inclusive bound: for day D, movements up to 'D 23:59:59' are summed. This is the
            ' opposite of the exclusive '< D 00:00:00' used by the non-reconciliation totals.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' The SUM row is always present, and a NULL sum for no matches goes through
        ' obtenerNumeroNoNulo like the other totals.
        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_ConciliacionBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_en_Recibos_ConciliacionBancaria_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Payment-linked counterpart of the reconciliation total above. It has a required account, no
    ''' visa filter and an inclusive day, and each payment link row adds its movement's amount once.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_en_Pagos_ConciliacionBancaria_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Pagos AS mcbp "
        query &= "WHERE mcbp.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "


        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_en_Pagos_ConciliacionBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_en_Pagos_ConciliacionBancaria_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Unlinked total for one account up to and including a day, with no visa filter. Adding the
    ''' three linked reconciliation totals gives the account's total up to that day when no movement
    ''' has more than one link row.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_ConciliacionBancaria_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb "

        ' This WHERE starts with a real condition, the account, so no 1=1 placeholder is needed
        ' before the ANDed exclusions.
        query &= "WHERE mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Recibos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Pagos) "
        query &= "AND mcb.id_movimiento_cuenta_bancaria "
        query &= "NOT IN (SELECT fk_id_movimiento_cuenta_bancaria FROM Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos) "

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_ConciliacionBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_ConciliacionBancaria_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Fund-linked reconciliation total for one account up to and including a day. It can be
    ''' limited to income or expense fund movements with the exact strings "Ingreso" or "Egreso";
    ''' any other value sums both.
    ''' </summary>
    Public Function traerImporteMovimientos_Cuentas_Bancarias_en_MovimientosFondos_ConciliacionBancaria_HastaFecha(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "", Optional ByVal strIngresoEgreso As String = "") As Double

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "SUM(mcb.imp_movimiento_cuenta_bancaria) "
        query &= "AS Importe "
        query &= "FROM Movimientos_Cuentas_Bancarias AS mcb, "
        query &= "Movimientos_Cuenta_Bancaria_en_Movimientos_Fondos AS mcbmf, "
        query &= "Movimientos_Fondos AS mf "
        query &= "WHERE mcbmf.fk_id_movimiento_cuenta_bancaria = mcb.id_movimiento_cuenta_bancaria "
        query &= "AND mcbmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query &= "AND mcb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        ' Only one flag is tested per choice, so a fund movement marked both as income and as
        ' expense is summed under either choice.
        Select Case strIngresoEgreso
            Case "Ingreso"
                query &= "AND (mf.es_ingreso = True) "
            Case "Egreso"
                query &= "AND (mf.es_egreso = True) "
        End Select

        ' An inclusive bound on the given day, matching the other reconciliation totals so they
        ' can be combined for one cut-off.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (mcb.fec_movimiento_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteMovimientos_Cuentas_Bancarias_en_MovimientosFondos_ConciliacionBancaria_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteMovimientos_Cuentas_Bancarias_en_MovimientosFondos_ConciliacionBancaria_HastaFecha = 0.0
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
