''' <summary>
''' Reads cash deposits into bank accounts from PostgreSQL and returns them either as a DataSet for
''' display or as a single summed amount. Each method builds its SELECT as text, joining deposits to
''' their account and, in most listings, to the bank as well. Every method creates a new connection
''' object in conPostgreSQL, opens it, runs its SQL and closes it, so no connection outlives a call.
''' Optional filters are added as extra AND clauses only when an argument is non-empty or non-zero.
''' Date arguments are parsed with CDate and rewritten as day-start or day-end timestamps, and a
''' deposit counts as visado when its visado date is not NULL. The row-navigation methods at the end
''' read whatever result the latest query left in conPostgreSQL, so a query method has to run before
''' them.
''' </summary>
Public Class clsDepositos_Efectivo_a_Cuentas_Bancarias

    ''' <summary>
    ''' The utility object is used only by the summing methods, to turn the Importe field into a
    ''' number before it is returned.
    ''' </summary>
    Dim util As New clsUtilidades

    ''' <summary>
    ''' This field is shared by all methods of the instance. Each method restarts it with its first
    ''' assignment, so it holds only the most recently built SQL.
    ''' </summary>
    Private query As String

    Public Function MaximoValor() As String

        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' A fresh connection object is created and opened on every call, replacing whatever
        ' conPostgreSQL held, including the row position read by the navigation methods.
        conPostgreSQL.openConection("")

        ' MAX over the whole table always yields one row, and its value is NULL when the table has
        ' no deposits.
        query = "SELECT MAX(id_deposito_efectivo_a_cuenta_bancaria) AS idDeposito_Efectivo_a_Cuenta_Bancaria" & _
                " FROM Depositos_Efectivo_a_Cuentas_Bancarias"

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The field is read after closeConection, relying on the result that consultas left in the
        ' connection object, and the highest id is returned as a String.
        Return conPostgreSQL.getCampo("idDeposito_Efectivo_a_Cuenta_Bancaria")


    End Function

    ''' <summary>
    ''' Lists every deposit with its account number, oldest first, optionally narrowed by one
    ''' free-text filter.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_DataSet(Optional ByVal Filtro As String = "") As DataSet
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Fecha"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        query += "decb.obs_deposito_efectivo_a_cuenta_bancaria AS ""Observaciones"" "
        ' The tables are joined through the WHERE clause, so a deposit whose account id matches no
        ' Cuentas_Bancarias row is left out.
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        If Filtro <> "" Then

            ' Single quotes are doubled so the text stays inside the SQL literal, and a % on each
            ' side makes it a contains match; a filter of ab'c becomes %ab''c%.
            Filtro = "%" & Replace(Filtro, "'", "''") & "%"

            ' ILIKE is PostgreSQL's case-insensitive LIKE. A row matches if the deposit number,
            ' the observations or the account number contains the text.
            query += "AND ((decb.nro_deposito_efectivo_a_cuenta_bancaria ILIKE '" & Filtro & "') "
            query += "or (decb.obs_deposito_efectivo_a_cuenta_bancaria ILIKE '" & Filtro & "') "
            query += "or (cb.nro_cuenta_bancaria ILIKE '" & Filtro & "')) "

        End If


        ' Rows are ordered by deposit date only, so rows with the same date come back in no set
        ' order.
        query += "ORDER BY decb.fec_deposito_efectivo_a_cuenta_bancaria "

        getDepositos_Efectivo_a_Cuentas_Bancarias_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Lists deposits still pending at a cut-off day: those deposited by the end of that day that
    ''' were either never visado or visado after it.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_NoVisadosHastaFecha_DataSet(Optional ByVal idCuentaBancaria As Long = 0, Optional ByVal fechaHasta As String = "", Optional ByVal FiltroNro As String = "") As DataSet

        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Fecha"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        ' The Cuenta column joins the account number and the bank name with ' - '. If either of
        ' them is NULL, the || operator makes the whole value NULL.
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco AS ""Cuenta"", "
        query += "decb.fec_visado_deposito_efectivo_a_cuenta_bancaria AS ""Visado"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        ' Zero means no account filter. The id is a Long, so concatenating it inserts only digits.
        If idCuentaBancaria <> 0 Then query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If FiltroNro <> "" Then

            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"

            query += "AND (decb.nro_deposito_efectivo_a_cuenta_bancaria ILIKE '" & FiltroNro & "') "

        End If

        ' Without fechaHasta none of the date or visado conditions below are added, so visado
        ' deposits are listed too.
        If fechaHasta <> "" Then

            ' CDate parses the text with the current culture and throws if it cannot. The result
            ' is set to the last second of that day, so deposits made at any hour of the day are
            ' counted.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria <= '" & fechaHasta & "') "
            ' A deposit visado after the cut-off still counts as pending at that moment. For
            ' example, a deposit made on the cut-off day and visado the next day is listed.
            query += "AND ((decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
            query += "OR (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria > '" & fechaHasta & "')) "

        End If


        query += "ORDER BY decb.fec_deposito_efectivo_a_cuenta_bancaria "

        getDepositos_Efectivo_a_Cuentas_Bancarias_NoVisadosHastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' This is the fullest listing: it adds the cash box and the operator to each row and lets the
    ''' caller combine filters on account, cash box, number, date range and visado state.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_Completo_DataSet(Optional ByVal idCuentaBancaria As Long = 0, Optional ByVal fechaDesde As String = "", Optional ByVal fechaHasta As String = "", Optional ByVal FiltroTipoFecha As String = "", Optional ByVal FiltroNro As String = "", Optional ByVal FiltroVisado As String = "", Optional ByVal IDCaja As Long = 0) As DataSet

        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Fecha"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco AS ""Cuenta"", "
        query += "c.des_caja AS ""Caja"", "
        query += "o.des_operario AS ""Usuario"", "
        query += "decb.fec_visado_deposito_efectivo_a_cuenta_bancaria AS ""Visado"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb, "
        query += "cajas AS c, "
        query += "operarios AS o, "
        query += "Bancos AS b "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        ' Cajas and operarios are joined the same way as the other tables, so a deposit without a
        ' matching cash box or operator is not listed.
        query += "AND decb.fk_id_caja = c.id_caja "
        query += "AND decb.fk_id_operario = o.id_operario "

        If idCuentaBancaria <> 0 Then query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If IDCaja <> 0 Then query += "AND decb.fk_id_caja = " & IDCaja & " "

        If FiltroNro <> "" Then

            FiltroNro = "%" & Replace(FiltroNro, "'", "''") & "%"

            query += "AND (decb.nro_deposito_efectivo_a_cuenta_bancaria ILIKE '" & FiltroNro & "') "

        End If

        ' The range is applied only when both dates are given; a fechaDesde or fechaHasta on its
        ' own is ignored.
        If fechaDesde <> "" And fechaHasta <> "" Then

            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            ' FiltroTipoFecha chooses which date the range applies to, and any value other than
            ' DEPOSITO or VISADO drops the range even when both dates are set. A VISADO range also
            ' excludes deposits not yet visado, because BETWEEN is never true for NULL.
            Select Case FiltroTipoFecha
                Case "DEPOSITO"
                    query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VISADO"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select

        End If

        If FiltroVisado <> "" Then
            Select Case FiltroVisado
                Case "VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
                Case "TODOS"

            End Select
        End If

        query += "ORDER BY decb.fec_deposito_efectivo_a_cuenta_bancaria "

        getDepositos_Efectivo_a_Cuentas_Bancarias_Completo_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Lists deposits from a start day onward, with the visado date as dd/MM/yyyy text. It covers
    ''' one account, or all accounts when idCuentaBancaria is 0.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Long, ByVal fechaDesde As String, ByVal strVisado As String) As DataSet
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Fecha"", "
        ' to_char turns the visado date into text, so this column sorts and compares as text. It
        ' stays NULL for deposits not yet visado.
        query += "to_char(decb.fec_visado_deposito_efectivo_a_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb, "
        ' Bancos is joined even though none of its columns is selected, so deposits on an account
        ' without a matching bank are still left out.
        query += "Bancos AS b "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        If idCuentaBancaria <> 0 Then query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            ' Any value other than VISADOS or NO VISADOS leaves the visado state unfiltered.
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
                Case Else

            End Select
        End If

        If fechaDesde <> "" Then
            ' The start is the first second of the given day, and >= includes it.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria >= '" & fechaDesde & "') "
        End If

        query += "ORDER BY decb.fec_deposito_efectivo_a_cuenta_bancaria"

        getDepositos_Efectivo_a_Cuentas_Bancarias_x_idCuentaBancaria_DesdeFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Lists deposits between two days inclusive, optionally for one account, and adds day-of-month
    ''' and week-number columns for grouping.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_EntreFecha_DataSet(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String, Optional ByVal IDCuentaBancaria As Long = 0) As DataSet

        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        ' Here the deposit date carries the caption Vencimiento, whereas the other listings call
        ' it Fecha, so grids bound to this DataSet must use that name.
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Vencimiento"", "
        query += "date_part('day'::text, decb.fec_deposito_efectivo_a_cuenta_bancaria) AS ""Dia"", "
        ' date_part('week') gives the ISO week number, and to_char with the mask 00 pads it to two
        ' digits with a leading blank kept for the sign; week 7 comes out as ' 07'.
        query += "to_char(date_part('WEEK'::text, decb.fec_deposito_efectivo_a_cuenta_bancaria),'00') AS ""Semana"", "
        query += "to_char(decb.fec_visado_deposito_efectivo_a_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        If IDCuentaBancaria <> 0 Then query += "AND decb.fk_id_cuenta_bancaria = " & IDCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
                Case Else

            End Select
        End If

        ' Both days are widened to full days, from 00:00:00 to 23:59:59, and BETWEEN includes both
        ' ends. If either day is empty, no date condition is added at all.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query += "ORDER BY "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria "

        getDepositos_Efectivo_a_Cuentas_Bancarias_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Lists one account's deposits up to the end of a given day, with the bank name and the visado
    ''' date as text.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Long, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(decb.fec_visado_deposito_efectivo_a_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        ' The account condition is always added, so passing 0 matches only deposits whose account
        ' id is 0, not all accounts.
        query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "


        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
                Case Else

            End Select
        End If

        If fechaHasta <> "" Then
            ' The listing runs through 23:59:59 of the given day, and an empty fechaHasta leaves
            ' it open-ended.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria <= '" & fechaHasta & "') "
        End If

        query += "ORDER BY decb.fec_deposito_efectivo_a_cuenta_bancaria"

        getDepositos_Efectivo_a_Cuentas_Bancarias_x_idCuentaBancaria_HastaFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()


    End Function


    ''' <summary>
    ''' Sums deposit amounts across all accounts between two days inclusive, optionally for one cash
    ''' box.
    ''' </summary>
    Public Function traerImporteDepositos_Efectivo_EntreFecha(ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal IDCaja As Long) As Double
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        ' SUM without GROUP BY returns exactly one row, whose value is NULL when no deposit
        ' matches. The field is then passed through util.obtenerNumeroNoNulo before it is
        ' returned.
        query += "SUM(decb.imp_deposito_efectivo_a_cuenta_bancaria) "
        query += "AS ""Importe"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        If IDCaja <> 0 Then
            query += "AND decb.fk_id_caja = " & IDCaja & " "
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        ' If the connection reports no row, 0 is returned without reading the field.
        If Not conPostgreSQL.estaVacio Then
            traerImporteDepositos_Efectivo_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteDepositos_Efectivo_EntreFecha = 0
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Lists one account's deposits between two days inclusive. As in the HastaFecha listing, the
    ''' account condition is always added, so 0 does not mean all accounts.
    ''' </summary>
    Public Function getDepositos_Efectivo_a_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Long, ByVal fechaDesde As String, ByVal fechaHasta As String, ByVal strVisado As String) As DataSet
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "decb.id_deposito_efectivo_a_cuenta_bancaria AS ""ID"", "
        query += "decb.nro_deposito_efectivo_a_cuenta_bancaria AS ""Número"", "
        query += "decb.fec_deposito_efectivo_a_cuenta_bancaria AS ""Fecha"", "
        query += "to_char(decb.fec_visado_deposito_efectivo_a_cuenta_bancaria,'dd/MM/yyyy') AS ""Visado"", "
        query += "decb.imp_deposito_efectivo_a_cuenta_bancaria AS ""Importe"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
                Case Else

            End Select
        End If

        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query += "ORDER BY decb.fec_deposito_efectivo_a_cuenta_bancaria"

        getDepositos_Efectivo_a_Cuentas_Bancarias_x_idCuentaBancaria_EntreFecha_DataSet = conPostgreSQL.consultas_DataSet(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sums the amounts of deposits made strictly before a given day, optionally per account, cash
    ''' box and visado state. Every argument is optional, and an empty or zero one adds no
    ''' condition.
    ''' </summary>
    Public Function traerImporteDepositos_Efectivo_HastaFecha(Optional ByVal idCuentaBancaria As Long = 0, Optional ByVal fechaHasta As String = "", Optional ByVal IDCaja As Long = 0, Optional ByVal strVisado As String = "") As Double
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "SUM(decb.imp_deposito_efectivo_a_cuenta_bancaria) "
        ' Because the alias is unquoted, PostgreSQL folds it to lowercase importe, unlike the
        ' quoted alias in traerImporteDepositos_Efectivo_EntreFecha.
        query += "AS Importe "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (decb.fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
                Case Else

            End Select
        End If

        If idCuentaBancaria <> 0 Then query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If IDCaja <> 0 Then query += "AND decb.fk_id_caja = " & IDCaja & " "

        If fechaHasta <> "" Then

            ' The day is set to 00:00:00 and compared with <, so that day's own deposits are
            ' excluded. For a given day the total covers everything up to the end of the previous
            ' day, which is a balance brought forward.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria < '" & fechaHasta & "') "

        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteDepositos_Efectivo_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteDepositos_Efectivo_HastaFecha = 0
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Sums one account's deposits up to and including a given day, for bank reconciliation.
    ''' </summary>
    Public Function traerImporteDepositos_Efectivo_HastaFechaConciliacionBancaria(ByVal idCuentaBancaria As Long, Optional ByVal fechaHasta As String = "") As Double
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "SUM(decb.imp_deposito_efectivo_a_cuenta_bancaria) "
        query += "AS Importe "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND decb.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If fechaHasta <> "" Then

            ' Unlike traerImporteDepositos_Efectivo_HastaFecha, the cut-off here is 23:59:59 with
            ' <=, so the given day's deposits are included. No visado filter is applied.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (decb.fec_deposito_efectivo_a_cuenta_bancaria <= '" & fechaHasta & "') "

        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteDepositos_Efectivo_HastaFechaConciliacionBancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteDepositos_Efectivo_HastaFechaConciliacionBancaria = 0
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Returns the grand total of all deposits whose account exists in Cuentas_Bancarias, with no
    ''' filters.
    ''' </summary>
    Public Function traerImporteDepositos_Efectivo_aCuentasBancarias() As Double
        'Entablar Conexion

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "SUM(decb.imp_deposito_efectivo_a_cuenta_bancaria) "
        query += "AS Importe "
        query += "FROM Depositos_Efectivo_a_Cuentas_Bancarias AS decb, "
        query += "Cuentas_Bancarias AS cb "

        query += "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImporteDepositos_Efectivo_aCuentasBancarias = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImporteDepositos_Efectivo_aCuentasBancarias = 0
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' Reads id_cheque from the current row of whatever query conPostgreSQL last ran. CLng throws
    ''' if the value cannot be converted to a Long.
    ''' </summary>
    Public Function getid_cheque() As Long
        Return CLng(conPostgreSQL.getCampo("id_cheque"))
    End Function

    ''' <summary>
    ''' The navigation members act on the connection object left by the most recent query method, so
    ''' one of those methods must run first. Each query method replaces that object, so a new query
    ''' discards the position reached here.
    ''' </summary>
    Public Function siguiente() As Boolean
        Return conPostgreSQL.Siguiente()
    End Function

    Public Function estaVacio() As Boolean
        Return conPostgreSQL.estaVacio()
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    Public Function CantidadRegistros() As Long
        Return conPostgreSQL.TotalFilas
    End Function

End Class
