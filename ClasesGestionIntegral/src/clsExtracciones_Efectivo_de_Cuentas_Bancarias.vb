' Reads cash withdrawals from bank accounts out of PostgreSQL, either as DataSets for grids and
' reports or as single summed amounts for cash and reconciliation screens. Each public query
' method follows the same path: it creates a new clsConectarPostgreSQL in conPostgreSQL, rebuilds
' the SQL in the query field from scratch, appends optional WHERE conditions, runs it and closes
' the connection. Withdrawals are joined to their bank account, and in most methods to the bank,
' through equality conditions in WHERE. The small cursor methods at the end (siguiente, estaVacio,
' primero, CantidadRegistros, getid_cheque) act on whatever result conPostgreSQL holds from the
' last call.
Imports System.Data
Imports ClasesConexionGestionIntegral
''' <summary>
''' Every method that queries replaces conPostgreSQL, so a caller that wants to walk a result with
''' siguiente or primero must do so before calling another query method on this or any other object
''' sharing that variable.
''' </summary>
Public Class clsExtracciones_Efectivo_de_Cuentas_Bancarias

#Region "Variables"
    ''' <summary>
    ''' Helper used by the traer* methods to turn the SUM column into a number, since SUM over no
    ''' rows gives NULL.
    ''' </summary>
    Private util As clsUtilidades
    ''' <summary>
    ''' Scratch buffer for the SQL text; every query method starts with a plain assignment, so
    ''' nothing from a previous call leaks into the next statement.
    ''' </summary>
    Private query As String

#End Region

#Region "Metodos"
    ''' <summary>
    ''' Only the helper is created here; the connection is opened per call, not kept for the life of
    ''' the object.
    ''' </summary>
    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Returns the highest withdrawal id as text, read from the single row that MAX produces; with
    ''' an empty table that value is NULL, and what getCampo hands back for it depends on
    ''' clsConectarPostgreSQL.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        ' MAX always yields exactly one row, so there is no estaVacio check before reading the
        ' field below.
        query = "SELECT MAX(id_extraccion_efectivo_de_cuenta_bancaria)"
        query = query & " AS idExtraccion_Efectivo_de_Cuenta_Bancaria"
        query = query & " FROM extracciones_efectivo_de_cuentas_bancarias"
        Call conPostgreSQL.consultas(query)
        Call conPostgreSQL.closeConection()

        ' The field name must match the alias given in the SELECT, including its mixed case as
        ' passed to getCampo.
        MaximoValor = conPostgreSQL.getCampo("idExtraccion_Efectivo_de_Cuenta_Bancaria")

    End Function


    ''' <summary>
    ''' Devuelve el DataSet para el GRID
    ''' </summary>
    ''' <param name="Filtro"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_DataSet(Optional ByVal Filtro As String = "") As DataSet
        ' Grid listing; the comma join plus the equality in WHERE acts as an inner join, so a
        ' withdrawal whose account row is missing does not appear.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Fecha"", "
        query = query & "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "eecb.obs_extraccion_efectivo_de_cuenta_bancaria AS ""Observaciones"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria " ' INNER JOIN

        ' aplico el filtrado
        If Filtro <> "" Then
            ' Single quotes are doubled so the text stays inside the SQL literal, and % on both
            ' sides makes ILIKE a case-insensitive contains match; typing O'Neil becomes
            ' '%O''Neil%'.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"
            ' One filter string is tried against both the withdrawal number and the account
            ' number, and a row appears if either contains it.
            query = query & "AND ((eecb.nro_extraccion_efectivo_de_cuenta_bancaria ILIKE '" & Filtro & "') "
            query = query & "or (cb.nro_cuenta_bancaria ILIKE '" & Filtro & "')) "
        End If

        ' Oldest first by withdrawal date; rows on the same date have no further ordering.
        query = query & "ORDER BY eecb.fec_extraccion_efectivo_de_cuenta_bancaria "

        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_DataSet = ds
    End Function

    ''' <summary>
    ''' Recupera los registros no visados asta una fecha, utilizado en las conciliaciones bancarias
    ''' </summary>
    ''' <param name="fechaHasta"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_NoVisadosHastaFecha_DataSet(
                    Optional ByVal idCuentaBancaria As Int64 = 0,
                    Optional ByVal fechaHasta As String = "",
                    Optional ByVal FiltroNro As String = "") As DataSet

        ' Lists withdrawals still pending reconciliation as of a cutoff day, optionally for one
        ' account and matching a number fragment.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Fecha"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "cb.nro_cuenta_bancaria "
        ' The account column shows the account number and bank name joined with ' - ', which is
        ' why Bancos is added to the join here.
        query = query & "|| ' - ' || "
        query = query & "b.des_banco AS ""Cuenta"", "
        query = query & "eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria AS ""Visado"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb"
        query = query & ", Bancos AS b "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "
        ' Zero means all accounts; any other value restricts to that account.
        If idCuentaBancaria <> 0 Then query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' aplico el filtrado si corresponde
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query = query & "AND (eecb.nro_extraccion_efectivo_de_cuenta_bancaria ILIKE '" & FiltroNro & "') "
        End If
        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaHasta <> "" Then
            ' CDate parses the text with the current culture and Format rewrites it as yyyy-MM-dd,
            ' then 23:59:59 is appended so the whole cutoff day is included, e.g. a withdrawal at
            ' 18:30 on that day passes the <= test.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria <= '" & fechaHasta & "') "
            ' A withdrawal counts as pending at the cutoff if it was never marked visado or was
            ' marked only after the cutoff, so one made before the cutoff and marked the next day
            ' still appears.
            query = query & "AND ((eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "
            query = query & "OR (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria > '" & fechaHasta & "')) "
        End If


        query = query & "ORDER BY eecb.fec_extraccion_efectivo_de_cuenta_bancaria "
        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_NoVisadosHastaFecha_DataSet = ds
    End Function

    ''' <summary>
    ''' General search used by list screens; every argument is optional and an empty string or zero
    ''' simply adds no condition for it.
    ''' </summary>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_Completo_DataSet(
                    Optional ByVal idCuentaBancaria As Int64 = 0,
                    Optional ByVal fechaDesde As String = "",
                    Optional ByVal fechaHasta As String = "",
                    Optional ByVal FiltroTipoFecha As String = "",
                    Optional ByVal FiltroNro As String = "",
                    Optional ByVal FiltroVisado As String = "",
                    Optional ByVal IDCaja As Int64 = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Fecha"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "cb.nro_cuenta_bancaria "
        query = query & "|| ' - ' || "
        query = query & "b.des_banco AS ""Cuenta"", "
        query = query & "eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria AS ""Visado"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb"
        query = query & ", Bancos AS b "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "
        If idCuentaBancaria <> 0 Then query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' Restricts to withdrawals linked to one cash box when a nonzero id is given.
        If IDCaja <> 0 Then query = query & "AND eecb.fk_id_caja = " & IDCaja & " "
        ' aplico el filtrado si corresponde
        If FiltroNro <> "" Then
            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"
            query = query & "AND (eecb.nro_extraccion_efectivo_de_cuenta_bancaria ILIKE '" & FiltroNro & "') "
        End If
        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' The date range is applied only when both ends are given, and then only for DEPOSITO
            ' (withdrawal date) or VISADO (visado date); any other FiltroTipoFecha adds no date
            ' condition at all.
            Select Case FiltroTipoFecha
                Case "DEPOSITO"
                    query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VISADO"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If

        ' aplico el filtrado
        If FiltroVisado <> "" Then
            ' Filtering by visado state is independent of the date filter above, so choosing a
            ' VISADO date range together with NO VISADOS adds conditions no row can meet and
            ' returns nothing.
            Select Case FiltroVisado
                Case "VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NOT NULL) "

                Case "NO VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "

                Case "TODOS"
                    ' todos los registros

            End Select

        End If

        query = query & "ORDER BY eecb.fec_extraccion_efectivo_de_cuenta_bancaria "
        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_Completo_DataSet = ds
    End Function

    ''' <summary>
    ''' Devuelve el DataSet para el REPORTE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Int64, ByVal fechaDesde As String, ByVal strVisado As String) As DataSet
        ' Report of withdrawals from a start day onward; idCuentaBancaria zero includes every
        ' account.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Fecha"", "
        query = query & "to_char(eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb"
        query = query & ", Bancos AS b "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "

        ' Bancos is joined but no bank column is selected, so its only effect is that withdrawals
        ' whose account has no matching bank are left out.
        If idCuentaBancaria <> 0 Then query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' aplico el filtrado para traer registros visados
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "
                Case Else
                    ' todos (ni especifica)
            End Select
        End If
        ' aplico el filtrado para traer a partir desde la fecha indicada
        If fechaDesde <> "" Then
            ' Start of day, 00:00:00, so the first day is included in full with >=.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query = query & "ORDER BY eecb.fec_extraccion_efectivo_de_cuenta_bancaria"
        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_x_idCuentaBancaria_DesdeFecha_DataSet = ds
    End Function


    ''' <summary>
    ''' Devuelve el DataSet para el REPORTE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_EntreFecha_DataSet(
                    ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String,
                    Optional ByVal IDCuentaBancaria As Int64 = 0) As DataSet
        ' Report over a date range; the withdrawal date is shown as Vencimiento and split into day
        ' and week columns for grouping.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Vencimiento"", "
        ' resguardar (no borrar)
        query = query & "date_part('day'::text, eecb.fec_extraccion_efectivo_de_cuenta_bancaria) AS ""Dia"", "
        ' date_part WEEK gives the ISO week number, and to_char with '00' pads it to two digits,
        ' e.g. week 7 becomes ' 07' with PostgreSQL's leading sign blank, so the text sorts in
        ' week order.
        query = query & "to_char(date_part('WEEK'::text, eecb.fec_extraccion_efectivo_de_cuenta_bancaria),'00') AS ""Semana"", "
        ' ----------------------------
        query = query & "to_char(eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "b.des_banco AS ""Banco"", "
        query = query & "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb"
        query = query & ", Bancos AS b "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "

        ' Zero means all accounts, the optional argument's default.
        If IDCuentaBancaria <> 0 Then query = query & "AND eecb.fk_id_cuenta_bancaria = " & IDCuentaBancaria & " "
        ' aplico el filtrado para traer registros visados
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "
                Case Else
                    ' todos (ni especifica)
            End Select
        End If
        ' aplico el filtrado para traer a partir desde la fecha indicada
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' Both ends must be given for the range to apply; one alone is ignored and the report
            ' covers all dates. Hasta gets 23:59:59 so BETWEEN keeps the last day whole.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' ordeno por fecha de vencimiento
        query = query & "ORDER BY "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria "

        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_EntreFecha_DataSet = ds
    End Function

    ''' <summary>
    ''' Devuelve el DataSet para el REPORTE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Int64, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet
        ' Report of one account's withdrawals up to and including a cutoff day.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Fecha"", "
        query = query & "to_char(eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "b.des_banco AS ""Banco"", "
        query = query & "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb"
        query = query & ", Bancos AS b "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "

        ' Unlike the methods above, the account condition is always added, so passing zero matches
        ' only rows whose account key is zero, not all accounts.
        query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' aplico el filtrado para traer registros visados
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "
                Case Else
                    ' todos (ni especifica)
            End Select
        End If
        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaHasta <> "" Then
            ' Appending 23:59:59 makes <= take in every time on the cutoff day.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query = query & "ORDER BY eecb.fec_extraccion_efectivo_de_cuenta_bancaria"
        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_x_idCuentaBancaria_HastaFecha_DataSet = ds
    End Function
    ''' <summary>
    ''' Devuelve el DataSet para el REPORTE
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getExtracciones_Efectivo_de_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Int64, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet
        ' Report of one account's withdrawals between two days inclusive, with the same visado
        ' choices as the other reports.
        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "eecb.id_extraccion_efectivo_de_cuenta_bancaria AS ""ID"", "
        query = query & "eecb.nro_extraccion_efectivo_de_cuenta_bancaria AS ""Número"", "
        query = query & "eecb.fec_extraccion_efectivo_de_cuenta_bancaria AS ""Fecha"", "
        query = query & "to_char(eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query = query & "eecb.imp_extraccion_efectivo_de_cuenta_bancaria AS ""Importe"", "
        query = query & "b.des_banco AS ""Banco"", "
        query = query & "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb"
        query = query & ", Bancos AS b "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "

        ' Always filtered by account, as in the HastaFecha report; zero does not mean all accounts
        ' here.
        query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' aplico el filtrado para traer registros visados
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "
                Case Else
                    ' todos (ni especifica)
            End Select
        End If
        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' BETWEEN is inclusive at both ends, so with 00:00:00 and 23:59:59 both boundary days
            ' count in full.
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query = query & "ORDER BY eecb.fec_extraccion_efectivo_de_cuenta_bancaria"
        ' retorno el conjunto de datos
        Dim ds As DataSet = conPostgreSQL.consultas_DataSet(query)
        Call conPostgreSQL.closeConection()

        getExtracciones_Efectivo_de_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet = ds
    End Function

    ''' <summary>
    ''' Total withdrawn into one cash box over a date range.
    ''' </summary>
    Public Function traerImporteExtracciones_Efectivo_EntreFecha(
                    ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDCaja As Int64) As Double

        ' Starting at zero means the function returns 0 if the result turns out to be empty.
        traerImporteExtracciones_Efectivo_EntreFecha = 0

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(eecb.imp_extraccion_efectivo_de_cuenta_bancaria) "
        query = query & "AS Importe "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        ' The cash box condition is unconditional, so IDCaja zero only sums rows whose cash box
        ' key is zero.
        query = query & "AND eecb.fk_id_caja = " & IDCaja & " "
        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' consultas
        Call conPostgreSQL.consultas(query)

        ' SUM always gives one row, NULL when nothing matched, so obtenerNumeroNoNulo is what
        ' turns an empty match into a number.
        If conPostgreSQL.estaVacio = False Then
            traerImporteExtracciones_Efectivo_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        End If
        ' fin
        Call conPostgreSQL.closeConection()

        ' The return value was already assigned above, so leaving here returns it unchanged.
        Exit Function
    End Function

    ''' <summary>
    ''' SE UTILIZA EN formComprobantes_Caja
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function traerImporteExtracciones_Efectivo_HastaFecha(Optional ByVal idCuentaBancaria As Int64 = 0, Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Int64 = 0, Optional ByVal strVisado As String = "") As Double

        ' Total before a given day, used by the cash vouchers screen; every filter is optional and
        ' zero or empty skips it.
        traerImporteExtracciones_Efectivo_HastaFecha = 0

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(eecb.imp_extraccion_efectivo_de_cuenta_bancaria) "
        query = query & "AS Importe "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        ' aplico el filtrado
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query = query & "AND (eecb.fec_visado_extraccion_efectivo_de_cuenta_bancaria IS NULL) "
                Case Else
                    ' todos (ni especifica)
            End Select
        End If
        ' Account and cash box filters are each added only when nonzero, so both can apply
        ' together.
        If idCuentaBancaria <> 0 Then query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If IDCaja <> 0 Then query = query & "AND eecb.fk_id_caja = " & IDCaja & " "
        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaHasta <> "" Then
            ' Unlike the other cutoffs, this one uses midnight at the start of the day with a
            ' strict <, so withdrawals on that day itself are not summed, only those on earlier
            ' days.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria < '" & fechaHasta & "') "
        End If
        ' consultas
        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = False Then
            traerImporteExtracciones_Efectivo_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        End If
        ' fin
        Call conPostgreSQL.closeConection()

        Exit Function
    End Function

    ''' <summary>
    ''' se utiliza en la conciliación bancaria
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function traerImporteExtracciones_Efectivo_HastaFechaConciliacionBancaria(ByVal idCuentaBancaria As Int64, Optional ByVal fechaHasta As String = "") As Double

        ' Sum for bank reconciliation of one account up to and including a cutoff day, with no
        ' visado or cash box condition.
        traerImporteExtracciones_Efectivo_HastaFechaConciliacionBancaria = 0

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(eecb.imp_extraccion_efectivo_de_cuenta_bancaria) "
        query = query & "AS Importe "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb "
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        ' Always filtered by the given account.
        query = query & "AND eecb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        ' aplico el filtrado para traer a partir de la fecha indicada
        If fechaHasta <> "" Then
            ' Inclusive end of day, matching the NoVisadosHastaFecha listing so totals and listed
            ' rows share the same cutoff.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query = query & "AND (eecb.fec_extraccion_efectivo_de_cuenta_bancaria <= '" & fechaHasta & "') "
        End If
        ' consultas
        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = False Then
            traerImporteExtracciones_Efectivo_HastaFechaConciliacionBancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        End If
        ' fin
        Call conPostgreSQL.closeConection()

        Exit Function
    End Function

    ''' <summary>
    ''' se utiliza para generar importes totales utilizados en el cierre de caja
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function traerImporteExtracciones_Efectivo_aCuentasBancarias() As Double
        ' Grand total of every withdrawal in the table, with no account, cash box, date or visado
        ' condition.
        traerImporteExtracciones_Efectivo_aCuentasBancarias = 0
        ' ---------------------------------------------------

        conPostgreSQL = New clsConectarPostgreSQL
        Call conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "SUM(eecb.imp_extraccion_efectivo_de_cuenta_bancaria) "
        query = query & "AS Importe "
        query = query & "FROM extracciones_efectivo_de_cuentas_bancarias AS eecb"
        query = query & ", Cuentas_Bancarias AS cb "
        ' The join still drops withdrawals whose account row is missing, so the total covers only
        ' withdrawals with a valid account.
        query = query & "WHERE eecb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        ' consultas
        Call conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = False Then
            traerImporteExtracciones_Efectivo_aCuentasBancarias = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        End If
        ' ---------------------------------------------------
        Call conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads id_cheque from the current result of conPostgreSQL; the value depends entirely on
    ''' which query last filled it.
    ''' </summary>
    Public Function getid_cheque() As Long
        getid_cheque = conPostgreSQL.getCampo("id_cheque")
    End Function

    ''' <summary>
    ''' mueve el puntero al siguiente registro
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function siguiente() As Boolean
        ' Advances the cursor of the last result held in conPostgreSQL; the Boolean comes straight
        ' from clsConectarPostgreSQL.
        siguiente = conPostgreSQL.Siguiente
    End Function

    ''' <summary>
    ''' detecta si el resultado está vacio
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function estaVacio() As Boolean
        ' Reports on the last result held in conPostgreSQL, not on any query of its own.
        estaVacio = conPostgreSQL.estaVacio
    End Function

    ''' <summary>
    ''' posiciona el puntero al principio del conjunto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub primero()
        ' Moves the cursor of the last result back to its first row, so it can be walked again
        ' with siguiente.
        Call conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' retorna el total de la cantidad de registros encontrados
    ''' </summary>
    ''' <returns></returns>
    Public Function CantidadRegistros() As Long
        ' Row count of the last result held in conPostgreSQL, as given by its TotalFilas.
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

#End Region


End Class
