' Builds read-only reports over the chart of accounts (planes_de_cuentas) and its journal
' movements, each returned as a DataSet. Every query method follows the same sequence: create a
' new conPostgreSQL connection object, open it, assemble a SQL string in the query field, run it
' through consultas_DataSet and close the connection. The ledger methods compute each balance as
' debit sums minus credit sums, using one correlated subquery per figure and per imputable
' account. CantidadRegistros reads the row count from whichever connection object the most recent
' query method left in conPostgreSQL, so it must be called after one of them.
Imports ClasesConexionGestionIntegral
Public Class clsPlanes_de_Cuentas
    ''' <summary>
    ''' Shared scratch buffer for the SQL text. Each query method resets it with a plain assignment
    ''' before appending, so a value left by an earlier call never leaks into the next query.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Lists every account, imputable or not, for browsing. A non-empty Filtro narrows the list to
    ''' rows whose description or code contains the text, ignoring case. This is the only method
    ''' that passes a caller-supplied connection string to openConection; the others always pass an
    ''' empty one.
    ''' </summary>
    Public Function getPlanesDeCuentas_DataSet(Optional ByVal Filtro As String = "", Optional ByVal strConnectionString As String = "") As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection(strConnectionString)

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        ' The code is shown through a to_char numeric template, while the filter below matches
        ' text(pc.cod_plan_de_cuenta), the unformatted value. A search on the code must therefore
        ' use the plain digits, not the grouped display form.
        query += "to_char(pc.cod_plan_de_cuenta, '0-0-00-00') AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Detalle"", "
        query += "pc.imputable AS ""Imputable"", "
        query += "pc.es_resultado AS ""Resultado"", "
        query += "pc.es_patrimonial AS ""Patrimonial"", "
        query += "pc.es_activo AS ""Vigente"" "
        query += "FROM planes_de_cuentas AS pc "
        ' With an empty Filtro no WHERE clause is added, so all accounts are returned, ordered by
        ' code.
        If Filtro <> "" Then
            ' Doubling single quotes keeps the value inside its SQL string literal. The
            ' surrounding % wildcards turn ILIKE into a case-insensitive "contains" test. For
            ' example, "caja" becomes '%caja%' and matches "Caja Chica".
            Filtro = "%" + Replace(Filtro, "'", "''") + "%"
            query += "WHERE ((pc.des_plan_de_cuenta ILIKE '" + Filtro + "') "
            ' Both ILIKE tests share one pair of parentheses, so a row qualifies if either the
            ' description or the code text contains the filter.
            query += "OR (text(pc.cod_plan_de_cuenta) ILIKE '" + Filtro + "')) "
        End If
        query += "ORDER BY pc.cod_plan_de_cuenta"

        ' The result is assigned before the connection is closed. If consultas_DataSet throws,
        ' closeConection is never reached, because no Try/Finally surrounds the call.
        getPlanesDeCuentas_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns only imputable accounts, the ones movements can be posted to. The extra "Plan"
    ''' column joins description and code as "description - code" for a single-text display.
    ''' ordenarPorCodigo picks the sort key: True (the default) sorts by code, False sorts
    ''' alphabetically by description.
    ''' </summary>
    Public Function getPlanesDeCuentasImputables_DataSet(Optional ByVal ordenarPorCodigo As Boolean = True) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        ' PostgreSQL's || operator concatenates the description, the literal " - " and the code
        ' into one text column aliased "Plan".
        query += "pc.des_plan_de_cuenta "
        query += "|| ' - ' || "
        query += "pc.cod_plan_de_cuenta AS ""Plan"" "
        query += "FROM planes_de_cuentas AS pc "
        query += "WHERE pc.imputable = TRUE "
        If ordenarPorCodigo Then
            query += "ORDER BY pc.cod_plan_de_cuenta"
        Else
            query += "ORDER BY pc.des_plan_de_cuenta"
        End If

        getPlanesDeCuentasImputables_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' General ledger for a date range. For each imputable account it returns Saldo Inicial (net
    ''' before fechaDesde), Debe and Haber (sums inside the range), Saldo Período (Debe minus Haber)
    ''' and Saldo Acumulado (opening plus period). Dates arrive as text and must be parseable by
    ''' CDate, or the call throws before any SQL runs. FiltroIDPlanDeCuenta = 0 returns all
    ''' imputable accounts; any other value restricts the result to that account id.
    ''' </summary>
    Public Function getPlanesDeCuentas_MayorGeneral_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, Optional ByVal FiltroIDPlanDeCuenta As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' The start is padded to midnight and the end to 23:59:59, so the inclusive BETWEEN below
        ' covers both whole days. The yyyy-MM-dd form gives the server an unambiguous literal
        ' whatever the client culture.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        ' Each Coalesce wraps a correlated SUM that links movements to their journal entry (for
        ' the date) and to the current account. SUM over no rows yields NULL, and without
        ' Coalesce(…,0) any account lacking movements on one side would get a NULL balance instead
        ' of a number.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' Strictly before the start timestamp, so no movement dated inside the range is counted in
        ' the opening balance.
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Inicial"", "
        ' Debe and Haber are shown separately, each restricted to the range by es_debe or
        ' es_haber. A movement is counted on a side only when that flag is True.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "AS ""Debe"", "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Haber"", "
        ' Saldo Período repeats the Debe and Haber subqueries and subtracts them, because SQL
        ' cannot reference a sibling column alias in the same SELECT list.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Período"", "
        ' Saldo Acumulado is the four-term sum (debits before − credits before) + (period debits −
        ' period credits), that is, Saldo Inicial + Saldo Período. For example, 500 debits and 200
        ' credits before the start, plus 300 debits and 100 credits inside the range, give opening
        ' 300, period 200 and accumulated 500. Movements after fechaHasta are never included.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "+ "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Acumulado"" "
        query += "FROM planes_de_cuentas as pc "
        query += "WHERE pc.imputable = true "
        ' The id is a Long turned into digits by CStr, so it is appended without quotes.
        If FiltroIDPlanDeCuenta <> 0 Then
            query += "AND (pc.id_plan_de_cuenta = " + CStr(FiltroIDPlanDeCuenta) + ") "
        End If
        ' Sorting by code, with description as a tiebreak, keeps the ledger in chart-of-accounts
        ' order.
        query += "ORDER BY "
        query += "pc.cod_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta "

        getPlanesDeCuentas_MayorGeneral_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same ledger columns as the date-range version, but the period is given as whole months from
    ''' mesDesde/anoDesde through mesHasta/anoHasta inclusive. The opening balance still uses a
    ''' timestamp cutoff at the first day of the start month. The period is selected by comparing
    ''' year and month parts, so the last month is covered in full with no end-of-day timestamp.
    ''' </summary>
    Public Function getPlanesDeCuentas_MayorGeneral_AnioMes_DataSet(ByVal mesDesde As Integer, ByVal anoDesde As Integer, ByVal mesHasta As Integer, ByVal anoHasta As Integer, Optional ByVal FiltroIDPlanDeCuenta As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        Dim fechaDesde As String
        ' Builds year-month-01 text from the integers and normalises it to yyyy-MM-dd with
        ' midnight time. With mesDesde 3 the text is "Y-3-01", and CDate must accept that
        ' single-digit month. The cutoff marks where Saldo Inicial stops and the month-based
        ' period begins, so the two sets never overlap.
        fechaDesde = Format(CDate(CStr(anoDesde) + "-" + CStr(mesDesde) + "-01"), "yyyy-MM-dd") + " 00:00:00"

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Inicial"", "
        ' Same debit sum as the date-range ledger, but bounded by year and month parts instead of
        ' BETWEEN.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' Lower bound: keep an entry if its year is after anoDesde, or if it falls in anoDesde or
        ' later with a month no earlier than mesDesde. Take a range from month 11 of year Y to
        ' month 2 of Y+1. Month 12 of Y passes (12 ≥ 11 and Y ≥ Y), month 1 of Y+1 passes on year
        ' > Y, and month 10 of Y fails both tests.
        query += "AND ((date_part('year', ac.fec_asiento_contable) > " & CStr(anoDesde) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) >= " & CStr(mesDesde) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) >= " & CStr(anoDesde) & ")) "
        ' Upper bound mirrors the lower one. Keep an entry if its year is before anoHasta, or if
        ' its month is at most mesHasta in a year no later than anoHasta. With the same range,
        ' month 1 of Y+1 passes (1 ≤ 2 and Y+1 ≤ Y+1), month 12 of Y passes on year < Y+1, and
        ' month 3 of Y+1 fails both tests.
        query += "AND ((date_part('year', ac.fec_asiento_contable) < " & CStr(anoHasta) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) <= " & CStr(mesHasta) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) <= " & CStr(anoHasta) & ")) "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "AS ""Debe"", "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND ((date_part('year', ac.fec_asiento_contable) > " & CStr(anoDesde) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) >= " & CStr(mesDesde) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) >= " & CStr(anoDesde) & ")) "
        query += "AND ((date_part('year', ac.fec_asiento_contable) < " & CStr(anoHasta) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) <= " & CStr(mesHasta) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) <= " & CStr(anoHasta) & ")) "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Haber"", "
        ' Saldo Período subtracts the month-bounded credit sum from the month-bounded debit sum.
        ' The bounds must stay identical to those in Debe and Haber for the columns to agree.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND ((date_part('year', ac.fec_asiento_contable) > " & CStr(anoDesde) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) >= " & CStr(mesDesde) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) >= " & CStr(anoDesde) & ")) "
        query += "AND ((date_part('year', ac.fec_asiento_contable) < " & CStr(anoHasta) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) <= " & CStr(mesHasta) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) <= " & CStr(anoHasta) & ")) "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND ((date_part('year', ac.fec_asiento_contable) > " & CStr(anoDesde) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) >= " & CStr(mesDesde) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) >= " & CStr(anoDesde) & ")) "
        query += "AND ((date_part('year', ac.fec_asiento_contable) < " & CStr(anoHasta) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) <= " & CStr(mesHasta) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) <= " & CStr(anoHasta) & ")) "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Período"", "
        ' Saldo Acumulado adds the timestamp-based opening net to the month-based period net, so
        ' it equals Saldo Inicial + Saldo Período. Entries after mesHasta/anoHasta are excluded.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "+ "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND ((date_part('year', ac.fec_asiento_contable) > " & CStr(anoDesde) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) >= " & CStr(mesDesde) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) >= " & CStr(anoDesde) & ")) "
        query += "AND ((date_part('year', ac.fec_asiento_contable) < " & CStr(anoHasta) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) <= " & CStr(mesHasta) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) <= " & CStr(anoHasta) & ")) "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND ((date_part('year', ac.fec_asiento_contable) > " & CStr(anoDesde) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) >= " & CStr(mesDesde) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) >= " & CStr(anoDesde) & ")) "
        query += "AND ((date_part('year', ac.fec_asiento_contable) < " & CStr(anoHasta) & ") "
        query += "OR (date_part('month', ac.fec_asiento_contable) <= " & CStr(mesHasta) & " "
        query += "AND date_part('year', ac.fec_asiento_contable) <= " & CStr(anoHasta) & ")) "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Acumulado"" "
        query += "FROM planes_de_cuentas as pc "
        query += "WHERE pc.imputable = true "
        ' As in the date-range ledger, 0 means every imputable account and any other value selects
        ' one account id.
        If FiltroIDPlanDeCuenta <> 0 Then
            query += "AND (pc.id_plan_de_cuenta = " + CStr(FiltroIDPlanDeCuenta) + ") "
        End If
        query += "ORDER BY "
        query += "pc.cod_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta "

        getPlanesDeCuentas_MayorGeneral_AnioMes_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns only the accumulated net (debits minus credits, from the beginning of the data
    ''' through fechaHasta) for imputable accounts flagged es_resultado. The opening and period
    ''' parts are summed in one expression rather than shown as separate columns. fechaDesde only
    ''' splits the sum in two, so moving it does not change the total as long as it does not pass
    ''' fechaHasta.
    ''' </summary>
    Public Function getSaldos_CuentasResultado_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        ' Four Coalesce'd sums: debits and credits before fechaDesde, then debits and credits
        ' within the range. Each NULL becomes 0, so the arithmetic always yields a number.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "+ "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Acumulado"" "
        query += "FROM planes_de_cuentas as pc "
        query += "WHERE pc.imputable = true "
        ' The only difference from getSaldos_CuentasPatrimoniales_DataSet is this flag test. An
        ' account flagged both ways would appear in both results.
        query += "AND pc.es_resultado = true "
        query += "ORDER BY "
        query += "pc.cod_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta "

        getSaldos_CuentasResultado_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same accumulated-balance calculation as getSaldos_CuentasResultado_DataSet, restricted
    ''' instead to imputable accounts flagged es_patrimonial.
    ''' </summary>
    Public Function getSaldos_CuentasPatrimoniales_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "+ "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable BETWEEN '" + fechaDesde + "' AND '" + fechaHasta + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Acumulado"" "
        query += "FROM planes_de_cuentas as pc "
        query += "WHERE pc.imputable = true "
        ' Selects accounts by the patrimonial flag. Together with imputable = true, non-imputable
        ' grouping accounts are excluded even if they carry the flag.
        query += "AND pc.es_patrimonial = true "
        query += "ORDER BY "
        query += "pc.cod_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta "

        getSaldos_CuentasPatrimoniales_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Opening balance only, at the first day of the given month and year, for every imputable
    ''' account, with no single-account filter. Only movements strictly before midnight of that day
    ''' are counted.
    ''' </summary>
    Public Function getPlanesDeCuentas_MayorGeneral_SaldoInicial_MesAno_DataSet(ByVal mes As Integer, ByVal Ano As Integer) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        Dim fechaDesde As String
        ' The text is laid out day/month/year and handed to CDate, which reads it under the
        ' current culture settings, then re-formatted as yyyy-MM-dd with midnight time for the
        ' server.
        fechaDesde = Format(CDate("01" + "/" + CStr(mes) + "/" + CStr(Ano)), "yyyy-MM-dd") + " 00:00:00"

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        ' Opening net is debits minus credits dated before the cutoff. Each side is Coalesce'd to
        ' 0, so an account with no earlier movements shows 0 rather than NULL.
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Inicial"" "
        query += "FROM planes_de_cuentas as pc "
        query += "WHERE pc.imputable = true "
        query += "ORDER BY "
        query += "pc.cod_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta "

        getPlanesDeCuentas_MayorGeneral_SaldoInicial_MesAno_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Opening balance before a given date, optionally for one account. This is the Saldo Inicial
    ''' column of the date-range ledger on its own. FiltroIDPlanDeCuenta = 0 returns all imputable
    ''' accounts.
    ''' </summary>
    Public Function getPlanesDeCuentas_MayorGeneral_SaldoInicial_DataSet(ByVal fechaDesde As String, Optional ByVal FiltroIDPlanDeCuenta As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' Any time of day in fechaDesde is dropped, so the cutoff is always midnight at the start
        ' of that date and movements on that day are excluded.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"

        query = "SELECT pc.id_plan_de_cuenta AS ""ID"", "
        query += "pc.cod_plan_de_cuenta AS ""Código"", "
        query += "pc.des_plan_de_cuenta AS ""Descripción"", "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_debe = True) "
        query += ",0)"
        query += "- "
        query += "Coalesce( "
        query += "(SELECT SUM(acm.imp_asiento_contable_movimiento) "
        query += "FROM asientos_contables_movimientos AS acm, "
        query += "asientos_contables AS ac "
        query += "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query += "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query += "AND (ac.fec_asiento_contable < '" + fechaDesde + "') "
        query += "AND acm.es_haber = True) "
        query += ",0)"
        query += "AS ""Saldo Inicial"" "
        query += "FROM planes_de_cuentas as pc "
        query += "WHERE pc.imputable = true "
        ' A non-zero id narrows the result to at most one row. An id of a non-imputable account
        ' yields no rows, because imputable = true still applies.
        If FiltroIDPlanDeCuenta <> 0 Then
            query += "AND (pc.id_plan_de_cuenta = " + CStr(FiltroIDPlanDeCuenta) + ") "
        End If
        query += "ORDER BY "
        query += "pc.cod_plan_de_cuenta, "
        query += "pc.des_plan_de_cuenta "

        getPlanesDeCuentas_MayorGeneral_SaldoInicial_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns TotalFilas from the connection object that the most recently run query method
    ''' assigned to conPostgreSQL. It reflects that last call and issues no query of its own, so it
    ''' must be called after the query whose count is wanted.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
