''' <summary>
''' Reads bank-to-bank transfer records from the PostgreSQL table
''' transferencias_entre_cuentas_bancarias. It returns DataSets for screens and reports, single sums
''' for balances, and the highest transfer id. Each query method first assigns a new connection
''' object to conPostgreSQL. It then builds SQL text in the query field, appending optional AND
''' clauses after a fixed "WHERE 1 = 1", runs it, and closes the connection. The last four methods
''' move through the rows of whatever conPostgreSQL holds at that moment, so they only make sense
''' after a method here has run a query with consultas. Every row-returning query is ordered by
''' transfer date, and the origin and destination accounts are shown as "account number - bank
''' description".
''' </summary>
Public Class clsTransferencias_Entre_Cuentas_Bancarias

    ''' <summary>
    ''' Helper used only by the traerImporte sum methods, to turn a possibly NULL aggregate into a
    ''' number before CDbl.
    ''' </summary>
    Private util As clsUtilidades = New clsUtilidades()
    ''' <summary>
    ''' Shared working buffer for the SQL text. Each method overwrites it from scratch, so after a
    ''' call it holds only the last statement built, and two calls on the same instance at once
    ''' would clobber each other.
    ''' </summary>
    Private query As String

#Region "Métodos Publicos"

    ''' <summary>
    ''' Returns the highest id_transferencia_entre_cuenta_bancaria as a string, read by column alias
    ''' from the single row MAX produces. On an empty table SQL MAX still returns one row, but its
    ''' value is NULL, so the result then depends on how getCampo reports a NULL field.
    ''' </summary>
    Public Function MaximoValor() As String

        ' A fresh connection object replaces whatever conPostgreSQL held before, so any row cursor
        ' left by an earlier query is discarded here.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT " _
        & "MAX(id_transferencia_entre_cuenta_bancaria) AS ""idTransferencia_Entre_Cuenta_Bancaria"" " _
        & "FROM transferencias_entre_cuentas_bancarias"
        ' The value is fetched with getCampo after closeConection, so this relies on consultas
        ' having already loaded the result row into the object.
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        Return conPostgreSQL.getCampo("idTransferencia_Entre_Cuenta_Bancaria")

    End Function

    ''' <summary>
    ''' Lists every transfer with number, date, both accounts, amount and observations, optionally
    ''' narrowed by a free-text filter. The filter matches either the transfer number or the
    ''' observations, case-insensitively. An empty Filtro returns the whole table ordered by date.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_DataSet(Optional ByVal Filtro As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        ' The two correlated subqueries build the account labels. Each one looks up the account by
        ' the transfer's foreign key and joins its bank, producing for example "1234 - BankName".
        ' When either lookup finds no row, the label is NULL rather than the transfer being
        ' dropped.
        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "tecb.obs_transferencia_entre_cuenta_bancaria AS ""Observaciones"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        ' "WHERE 1 = 1" lets every optional condition below start with AND, whatever combination
        ' of filters is applied.
        query += "WHERE 1 = 1 "

        If Filtro <> "" Then
            ' Wraps the text in % so ILIKE matches it anywhere in the column: a filter of 45
            ' becomes '%45%' and matches numbers such as 0450 or 1453. Single quotes are doubled
            ' so the text stays inside the quoted SQL literal.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            ' The OR is parenthesized as one group so it combines with "1 = 1" by AND instead of
            ' widening the WHERE clause.
            query += "AND ((tecb.nro_transferencia_entre_cuenta_bancaria ILIKE '" & Filtro & "') "
            query += "or (tecb.obs_transferencia_entre_cuenta_bancaria ILIKE '" & Filtro & "')) "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria "

        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Lists transfers still unreconciled ("no visados") as of a cut-off day. A transfer qualifies
    ''' if it was made on or before that day and either has no visado date or was only marked visado
    ''' after that day. This lets a report show what was outstanding on a past date even if it has
    ''' since been cleared. Origin account and transfer-number filters are optional, and a value of
    ''' 0 or "" disables each.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_NoVisadosHastaFecha_DataSet(Optional ByVal idCuentaBancariaOrigen As Long = 0, Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNro As String = "") As DataSet

        ' Unlike the two methods above, the connection is opened only after the SQL is fully
        ' built, just around the query itself.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"", "
        query += "tecb.fec_visado_transferencia_entre_cuenta_bancaria AS ""Visado"", "
        query += "tecb.obs_transferencia_entre_cuenta_bancaria AS ""Observaciones"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        If idCuentaBancariaOrigen <> 0 Then
            ' The id is concatenated as a Long, so no quoting is needed; 0 is reserved to mean
            ' "any origin account".
            query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancariaOrigen & " "
        End If

        If FiltroNro <> "" Then
            FiltroNro = "%" & FiltroNro.Replace("'", "''") & "%"
            query += "AND (tecb.nro_transferencia_entre_cuenta_bancaria ILIKE '" & FiltroNro & "') "
        End If

        If fechaHasta <> "" Then
            ' The cut-off is pushed to the last second of the chosen day, so a transfer stamped
            ' 18:30 on that day is still included. CDate parses the incoming string with the
            ' current culture's rules and throws if it is not a valid date.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria <= '" & fechaHasta & "') "
            ' The visado test exists only inside this block. Without fechaHasta, the method
            ' applies no visado condition and returns visado and non-visado transfers alike.
            query += "AND ((tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            ' Strictly later than the cut-off: a transfer marked visado at exactly 23:59:59 on the
            ' cut-off day counts as already visado and is excluded.
            query += "OR (tecb.fec_visado_transferencia_entre_cuenta_bancaria > '" & fechaHasta & "')) "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria "

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' General search behind a filter screen, combining optional origin account, number text, a
    ''' date range on a selectable date column, and a visado state. Every parameter defaults to "no
    ''' filter", so calling it with no arguments returns all transfers ordered by date.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_Completo_DataSet(Optional ByVal idCuentaBancariaOrigen As Long = 0, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroTipoFecha As String = "", Optional ByVal FiltroNro As String = "", Optional ByVal FiltroVisado As String = "") As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"", "
        query += "tecb.fec_visado_transferencia_entre_cuenta_bancaria AS ""Visado"", "
        query += "tecb.obs_transferencia_entre_cuenta_bancaria AS ""Observaciones"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        If idCuentaBancariaOrigen <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancariaOrigen & " "
        End If

        If FiltroNro <> "" Then
            FiltroNro = "%" & FiltroNro.Replace("'", "''") & "%"
            query += "AND (tecb.nro_transferencia_entre_cuenta_bancaria ILIKE '" & FiltroNro & "') "
        End If

        ' The date range is applied only when both ends are given. A single date is ignored rather
        ' than treated as an open range.
        If fechaDesde <> "" And fechaHasta <> "" Then

            ' The range spans whole days: the start is moved to 00:00:00 and the end to 23:59:59.
            ' With BETWEEN being inclusive, one chosen day covers its full 24 hours.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"

            ' FiltroTipoFecha picks which column the range applies to: "DEPOSITO" uses the
            ' transfer date and "VISADO" uses the visado date. Any other value, including "",
            ' silently drops the date range even though both dates were parsed.
            Select Case FiltroTipoFecha
                Case "DEPOSITO"
                    query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VISADO"
                    ' Filtering by visado date implicitly excludes non-visado rows, because a NULL
                    ' visado date never satisfies BETWEEN.
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select

        End If

        If FiltroVisado <> "" Then

            Select Case FiltroVisado

                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "

                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "

                Case "TODOS"

            End Select

        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria "

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Lists transfers leaving one origin account from a start day onward, with an optional
    ''' visado-state filter. Unlike the listings above, Visado is returned as text formatted by
    ''' to_char, so the DataSet column holds a string, or NULL when not visado, rather than a
    ''' timestamp.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_x_idCuentaBancariaOrigen_DesdeFecha_DataSet(ByVal idCuentaBancariaOrigen As Long, ByVal fechaDesde As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(tecb.fec_visado_transferencia_entre_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        ' An id of 0 disables the account filter even though the parameter is not optional,
        ' returning transfers from every origin.
        If idCuentaBancariaOrigen <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancariaOrigen & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaDesde <> "" Then
            ' Start of the chosen day, so transfers at any time on that day are included by the >=
            ' comparison.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria"

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Mirror of the origin-account method above, differing only in that the account filter applies
    ''' to the destination foreign key. The two results can be combined to see money leaving and
    ''' entering one account from the same start day.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_x_idCuentaBancariaDestino_DesdeFecha_DataSet(ByVal idCuentaBancariaDestino As Long, ByVal fechaDesde As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(tecb.fec_visado_transferencia_entre_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        ' 0 means "any destination account", as with the origin id elsewhere in this class.
        If idCuentaBancariaDestino <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_destino = " & idCuentaBancariaDestino & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria"

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Lists transfers inside a date range for a calendar- or schedule-style view. Alongside the
    ''' usual columns, it adds the day of month and the week number of each transfer date, and it
    ''' labels that date "Vencimiento" instead of "Fecha". The origin account filter is optional and
    ''' defaults to all accounts.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_EntreFecha_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String, Optional ByVal IDCuentaBancariaOrigen As Long = 0) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Vencimiento"", "
        ' date_part returns the day of month as a number, for example 7 for the seventh.
        query += "date_part('day'::text, tecb.fec_transferencia_entre_cuenta_bancaria) AS ""Dia"", "
        ' PostgreSQL's WEEK field is the ISO week number. to_char with the '00' pattern zero-pads
        ' it to two digits, and PostgreSQL reserves a leading sign position, so week 5 comes back
        ' as " 05" with a leading space. This keeps the values in week order when sorted as text.
        query += "to_char(date_part('WEEK'::text, tecb.fec_transferencia_entre_cuenta_bancaria),'00') AS ""Semana"", "
        query += "to_char(tecb.fec_visado_transferencia_entre_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        If IDCuentaBancariaOrigen <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_origen = " & IDCuentaBancariaOrigen & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' As in the general search, the range applies only when both ends are supplied; otherwise
        ' every date passes.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query += "ORDER BY "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria "

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Lists transfers leaving an origin account up to and including a given day, with an optional
    ''' visado-state filter. An empty fechaHasta removes the upper bound, and an id of 0 removes the
    ''' account filter.
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_x_idCuentaBancariaOrigen_HastaFecha_DataSet(ByVal idCuentaBancariaOrigen As Long, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(tecb.fec_visado_transferencia_entre_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        If idCuentaBancariaOrigen <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancariaOrigen & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaHasta <> "" Then
            ' End of the chosen day, so the <= comparison includes every transfer made on that
            ' day.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria"

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Destination-side twin of the previous method, with the same inclusive end-of-day cut-off and
    ''' the same 0 / "" meaning "no filter".
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_x_idCuentaBancariaDestino_HastaFecha_DataSet(ByVal idCuentaBancariaDestino As Long, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(tecb.fec_visado_transferencia_entre_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "

        If idCuentaBancariaDestino <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_destino = " & idCuentaBancariaDestino & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria"

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    Public Function traerImporteDepositos_Efectivo_EntreFecha(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDCaja As Long) As Double

    End Function

    ''' <summary>
    ''' Lists transfers from one origin account inside a date range, with an optional visado-state
    ''' filter. Unlike the other listings, the account condition is always added, so an id of 0
    ''' filters on id 0 instead of meaning "all accounts".
    ''' </summary>
    Public Function getTransferencias_Entre_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancariaOrigen As Long, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "tecb.id_transferencia_entre_cuenta_bancaria AS ""ID"", "
        query += "tecb.nro_transferencia_entre_cuenta_bancaria AS ""Número"", "
        query += "tecb.fec_transferencia_entre_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(tecb.fec_visado_transferencia_entre_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "tecb.imp_transferencia_entre_cuenta_bancaria AS ""Importe"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Origen"", "
        query += "(SELECT "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco "
        query += "FROM Cuentas_Bancarias AS cb, Bancos AS b "
        query += "WHERE tecb.fk_id_cuenta_bancaria_destino = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco) "
        query += "AS ""Cuenta Destino"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1 = 1 "
        query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancariaOrigen & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        ' Both bounds must be present for the range to apply. Each bound is widened to cover its
        ' whole day before the inclusive BETWEEN.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") + " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query += "ORDER BY tecb.fec_transferencia_entre_cuenta_bancaria"

        conPostgreSQL.openConection("")
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()

        Return ds

    End Function

    ''' <summary>
    ''' Sums the amounts of transfers leaving an account before a given day, optionally limited to a
    ''' visado state. This is the outgoing part of an opening balance: the result excludes the
    ''' cut-off day itself. The sum is returned as a Double, and 0 is returned when the query yields
    ''' no row.
    ''' </summary>
    Public Function traerImporteTransferenciasOrigen_HastaFecha(Optional ByVal idCuentaBancariaOrigen As Long = 0, Optional ByVal fechaHasta As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "SUM(tecb.imp_transferencia_entre_cuenta_bancaria) "
        query += "AS ""Importe"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1=1 "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        If idCuentaBancariaOrigen <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancariaOrigen & " "
        End If

        If fechaHasta <> "" Then
            ' The bound is midnight at the start of the chosen day, combined with a strict <. A
            ' transfer made at 10:00 on that day is therefore not counted, whereas the listing
            ' methods with "HastaFecha" include it.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria < '" & fechaHasta & "') "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        Dim retorno As Double
        ' A SUM without GROUP BY always returns exactly one row. When no transfer matches, that
        ' row carries NULL, so the NULL case reaches obtenerNumeroNoNulo rather than the Else
        ' branch.
        If Not conPostgreSQL.estaVacio Then
            retorno = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            retorno = 0
        End If

        conPostgreSQL.closeConection()

        Return retorno

    End Function

    ''' <summary>
    ''' Incoming counterpart of the previous method: it sums transfers arriving at a destination
    ''' account before the cut-off day, with the same exclusive midnight bound. Subtracting the
    ''' origin sum from this one gives the net effect of inter-account transfers on an account
    ''' before that day.
    ''' </summary>
    Public Function traerImporteTransferenciasDestino_HastaFecha(Optional ByVal idCuentaBancariaDestino As Long = 0, Optional ByVal fechaHasta As String = "", Optional ByVal strVisado As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()

        query = "SELECT "
        query += "SUM(tecb.imp_transferencia_entre_cuenta_bancaria) "
        query += "AS ""Importe"" "
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb "
        query += "WHERE 1=1 "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (tecb.fec_visado_transferencia_entre_cuenta_bancaria IS NULL) "
            End Select
        End If

        If idCuentaBancariaDestino <> 0 Then
            query += "AND tecb.fk_id_cuenta_bancaria_destino = " & idCuentaBancariaDestino & " "
        End If

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 00:00:00"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria < '" & fechaHasta & "') "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        Dim retorno As Double
        If Not conPostgreSQL.estaVacio Then
            retorno = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            retorno = 0
        End If

        conPostgreSQL.closeConection()

        Return retorno

    End Function

    ''' <summary>
    ''' Sums transfers leaving one account up to the end of a given day, for bank reconciliation.
    ''' Unlike traerImporteTransferenciasOrigen_HastaFecha, the cut-off day is included here, no
    ''' visado filter is applied, and the account id is mandatory.
    ''' </summary>
    Public Function traerImporteTransferencias_HastaFechaConciliacionBancaria(ByVal idCuentaBancaria As Long, Optional ByVal fechaHasta As String = "") As Double

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL()
        query = "SELECT "
        query += "SUM(tecb.imp_transferencia_entre_cuenta_bancaria) "
        query += "AS Importe "
        ' Joining Cuentas_Bancarias on the origin key means transfers whose origin account row
        ' does not exist are left out of the sum.
        query += "FROM transferencias_entre_cuentas_bancarias AS tecb, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE tecb.fk_id_cuenta_bancaria_origen = cb.id_cuenta_bancaria "
        query += "AND tecb.fk_id_cuenta_bancaria_origen = " & idCuentaBancaria & " "

        If fechaHasta <> "" Then
            ' End-of-day bound with <=, so every transfer dated on the chosen day is counted, at
            ' any hour.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") + " 23:59:59"
            query += "AND (tecb.fec_transferencia_entre_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.openConection("")
        conPostgreSQL.consultas(query)

        Dim retorno As Double
        If Not conPostgreSQL.estaVacio Then
            retorno = CDbl(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe")))
        Else
            retorno = 0
        End If

        conPostgreSQL.closeConection()

        Return retorno

    End Function

    Public Function getid_cheque() As Long
        Return CLng(conPostgreSQL.getCampo("id_cheque"))
    End Function

    ''' <summary>
    ''' Advances the row cursor of the result last loaded into conPostgreSQL by consultas, and
    ''' returns its Boolean outcome.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    ''' <summary>
    ''' Reports whether the last query run through conPostgreSQL returned no rows. It reflects
    ''' whichever method in this class ran most recently.
    ''' </summary>
    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    ''' <summary>
    ''' Moves the cursor of the current conPostgreSQL result back to its first row, so the rows can
    ''' be walked again with siguiente.
    ''' </summary>
    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the result currently held by conPostgreSQL, so it is only meaningful after a
    ''' query has been run through this class.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

#End Region

End Class
