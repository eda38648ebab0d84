''' <summary>
''' Builds PostgreSQL queries over the plazos_fijos table and runs them. The table is joined to
''' Cuentas_Bancarias and, in most methods, to Bancos. Each query method assigns a new
''' clsConectarPostgreSQL to the shared conPostgreSQL variable and opens it. It then assembles the
''' SQL in the query field, runs it, and closes the connection in a Finally block. The DataSet
''' methods return the rows for grids, and the traerImporte methods return a single summed amount as
''' a Double. The cursor helpers at the end act on whatever conPostgreSQL a query method assigned
''' last, so they must be called after one of those methods.
''' </summary>
Public Class clsPlazos_Fijos
    ''' <summary>
    ''' Helper used only by the traerImporte methods to turn the SUM column into a number through
    ''' obtenerNumeroNoNulo.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Reused SQL buffer. Every query method reassigns it with a plain "=" before appending, so
    ''' text from an earlier call never leaks into the next one.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Returns the highest id_plazo_fijo as a string. When the table has no rows, MAX yields NULL,
    ''' and the result is whatever getCampo gives for a NULL field.
    ''' </summary>
    Public Function MaximoValor() As String
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        ' MAX scans the whole table with no join, so ids whose bank account is missing still
        ' count, unlike in the listing methods.
        query = "SELECT MAX(id_plazo_fijo) AS idPlazoFijo FROM plazos_fijos"
        conPostgreSQL.consultas(query)

        Finally
            conPostgreSQL.closeConection()
        End Try

        ' The field is read after the Finally block has already called closeConection, so the
        ' value comes from the connection object, not from an open cursor.
        Return conPostgreSQL.getCampo("idPlazoFijo")
    End Function
    ''' <summary>
    ''' Lists every plazo fijo with its account number, ordered by creation date. A non-empty Filtro
    ''' keeps only rows whose maturity date text or account number contains it.
    ''' </summary>
    Public Function getPlazos_Fijos_DataSet(Optional ByVal Filtro As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "pf.obs_plazo_fijo AS ""Observaciones"" "
        ' The comma join with the WHERE equality acts as an inner join, so a plazo fijo whose
        ' fk_id_cuenta_bancaria matches no account is not returned.
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        If Filtro <> "" Then
            ' The filter is wrapped in % for a substring match, and each single quote is doubled
            ' so it stays inside the SQL literal. For example, a'b becomes '%a''b%'.
            Filtro = "%" & Filtro.Replace("'", "''") & "%"
            ' The maturity date is cast to text so that ILIKE (case-insensitive) can match part of
            ' it. The match uses PostgreSQL's text form of the date, not the user's display
            ' format.
            query += "AND ((pf.fec_venc_plazo_fijo::text ILIKE '" & Filtro & "') "
            query += "or (cb.nro_cuenta_bancaria ILIKE '" & Filtro & "')) "
        End If
        query += "ORDER BY pf.fec_plazo_fijo "

        ' The Return inside Try still runs the Finally, so the connection is closed after the
        ' DataSet is built and before the caller receives it.
        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Lists plazos fijos with their account and bank description. All filters are optional:
    ''' account id 0 and empty strings add no condition. With fechaHasta, it keeps only rows that
    ''' were created by that day and had not been visado by then.
    ''' </summary>
    Public Function getPlazos_Fijos_NoVisadosHastaFecha_DataSet(Optional ByVal idCuentaBancaria As Long = 0, _
                                                                Optional ByVal fechaHasta As String = "", _
                                                                Optional ByVal FiltroNro As String = "") As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        ' The account number and the bank name are concatenated with " - " into a single Cuenta
        ' column. The || operator returns NULL if either part is NULL.
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco AS ""Cuenta"", "
        query += "pf.fec_visado_plazo_fijo AS ""Visado"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        ' Zero means all accounts. The Long is concatenated without quotes because it is numeric.
        If idCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' Despite the name FiltroNro, the text is matched against the maturity date, not against
        ' any number column.
        If FiltroNro <> "" Then
            FiltroNro = "%" & FiltroNro.Replace("'", "''") & "%"
            query += "AND (pf.fec_venc_plazo_fijo::text ILIKE '" & FiltroNro & "') "
        End If

        ' With an empty fechaHasta, neither the cutoff nor the visado condition is added, so
        ' visado and non-visado rows are both returned.
        If fechaHasta <> "" Then
            ' CDate parses the input with the current culture, and the date is rewritten as
            ' yyyy-MM-dd plus 23:59:59 so that the whole cutoff day is included. Text that cannot
            ' be parsed makes CDate throw, and the Finally still closes the connection.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (pf.fec_plazo_fijo <= '" & fechaHasta & "') "
            ' The row counts as not visado at the cutoff either when it has no visado date at all
            ' or when it was visado after the cutoff instant.
            query += "AND ((pf.fec_visado_plazo_fijo IS NULL) "
            query += "OR (pf.fec_visado_plazo_fijo > '" & fechaHasta & "')) "
        End If

        query += "ORDER BY pf.fec_plazo_fijo "

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' General search used by screens with many filters: account, caja, a date range applied to one
    ''' of three date columns, text on the maturity date, and visado state. Every parameter is
    ''' optional, and its empty or zero value skips that condition.
    ''' </summary>
    Public Function getPlazos_Fijos_Completo_DataSet(Optional ByVal idCuentaBancaria As Long = 0, _
                                                     Optional ByVal fechaDesde As String = "", _
                                                     Optional ByVal fechaHasta As String = "", _
                                                     Optional ByVal FiltroTipoFecha As String = "", _
                                                     Optional ByVal FiltroNro As String = "", _
                                                     Optional ByVal FiltroVisado As String = "",
                                                     Optional ByVal IDCaja As Long = 0
                                                     ) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "cb.nro_cuenta_bancaria "
        query += "|| ' - ' || "
        query += "b.des_banco AS ""Cuenta"", "
        query += "pf.fec_visado_plazo_fijo AS ""Visado"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "

        ' Account and caja filters are independent, so giving both narrows the result to rows that
        ' match both.
        If idCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If
        ' Zero skips the caja condition. Rows with a NULL fk_id_caja are then included, but they
        ' would never match a non-zero IDCaja.
        If IDCaja <> 0 Then
            query += "AND pf.fk_id_caja = " & IDCaja & " "
        End If

        ' The same substring match on the maturity date text as in the other listings, with the
        ' same quote doubling.
        If FiltroNro <> "" Then
            FiltroNro = "%" & FiltroNro.Replace("'", "''") & "%"
            query += "AND (pf.fec_venc_plazo_fijo::text ILIKE '" & FiltroNro & "') "
        End If

        Dim resultado As DataSet
        ' The range is applied only when both ends are given. One bound alone is ignored rather
        ' than treated as open-ended.
        If fechaDesde <> "" And fechaHasta <> "" Then
            '########################################################
            ' cambio a formato postgresql
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' The start is set to 00:00:00 and the end to 23:59:59, so BETWEEN, which is
            ' inclusive, covers both days entirely.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            '########################################################

            Select Case FiltroTipoFecha
                ' Only the exact strings ALTA, VENCIMIENTO and VISADO select a column. Any other
                ' FiltroTipoFecha leaves the dates parsed but adds no date condition.
                Case "ALTA"
                    query += "AND (pf.fec_plazo_fijo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                Case "VENCIMIENTO"
                    query += "AND (pf.fec_venc_plazo_fijo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
                ' A range on the visado date also drops rows that were never visado, because NULL
                ' never satisfies BETWEEN.
                Case "VISADO"
                    query += "AND (pf.fec_visado_plazo_fijo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
            End Select
        End If


        ' Only VISADOS and NO VISADOS add a condition. The outer If only skips the Select for an
        ' empty string.
        If FiltroVisado <> "" Then
            Select Case FiltroVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case "TODOS"

            End Select
        End If

        query += "ORDER BY pf.fec_plazo_fijo "

        resultado = conPostgreSQL.consultas_DataSet(query)

        Return resultado
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Lists plazos fijos created on or after fechaDesde, optionally for one account and by visado
    ''' state. The visado date is returned already formatted as text.
    ''' </summary>
    Public Function getPlazos_Fijos_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Long, _
                                                                          ByVal fechaDesde As String, _
                                                                          ByVal strVisado As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        ' to_char turns the visado timestamp into a dd/MM/yyyy string, so the column is text
        ' rather than a date and sorts as text if the grid sorts it. A NULL visado stays NULL.
        query += "to_char(pf.fec_visado_plazo_fijo,'dd/MM/yyyy') AS ""Visado"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        ' Although idCuentaBancaria is not optional here, 0 still means all accounts.
        If idCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                ' Any value other than the two recognised ones applies no visado condition.
                Case Else

            End Select
        End If
        ' The lower bound is midnight of the given day, and >= includes rows created during that
        ' day.
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (pf.fec_plazo_fijo >= '" & fechaDesde & "') "
        End If

        query += "ORDER BY pf.fec_plazo_fijo"

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Like the DesdeFecha listing, but it returns only plazos fijos that have an acreditado visado
    ''' date and adds the interest column. It filters and orders by maturity date instead of
    ''' creation date.
    ''' </summary>
    Public Function getPlazos_Fijos_Acreditados_x_idCuentaBancaria_DesdeFecha_DataSet(ByVal idCuentaBancaria As Long, _
                                                        ByVal fechaDesde As String, _
                                                        ByVal strVisado As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "to_char(pf.fec_visado_plazo_fijo,'dd/MM/yyyy') AS ""Visado"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "pf.imp_intereses AS ""Intereses"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        ' This condition is fixed and always added. It is separate from the optional visado filter
        ' below, which tests fec_visado_plazo_fijo, a different column.
        query += "AND (pf.fec_visado_acreditado_plazo_fijo IS NOT NULL) "

        If idCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        If fechaDesde <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            ' The date bound applies to the maturity date here, unlike in the non-acreditado
            ' DesdeFecha method, which uses the creation date.
            query += "AND (pf.fec_venc_plazo_fijo >= '" & fechaDesde & "') "
        End If

        ' Ordering by maturity date matches the date used in the filter above.
        query += "ORDER BY pf.fec_venc_plazo_fijo"

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Lists plazos fijos created within a range, with bank and account plus day-of-month and week
    ''' columns for grouping. The account filter is optional and comes last in the parameter list.
    ''' </summary>
    Public Function getPlazos_Fijos_EntreFecha_DataSet(ByVal fechaDesde As String, _
                                                      ByVal fechaHasta As String, _
                                                      ByVal strVisado As String, _
                                                      Optional ByVal IDCuentaBancaria As Long = 0) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        ' date_part returns the day of the month of the creation timestamp as a number. For
        ' example, the 7th gives 7.
        query += "date_part('day'::text, pf.fec_plazo_fijo) AS ""Dia"", "
        ' date_part('WEEK') gives the ISO week number. to_char with mask 00 pads it to two digits
        ' and reserves a leading sign position, so week 7 becomes " 07" with a leading space. The
        ' padding keeps text sorting in week order.
        query += "to_char(date_part('WEEK'::text, pf.fec_plazo_fijo),'00') AS ""Semana"", "
        query += "to_char(pf.fec_visado_plazo_fijo,'dd/MM/yyyy') AS ""Visado"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        If IDCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & IDCuentaBancaria & " "
        End If

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        ' As in the Completo search, the range is used only when both bounds are non-empty, and
        ' BETWEEN includes both full days.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (pf.fec_plazo_fijo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query += "ORDER BY "
        query += "pf.fec_plazo_fijo "

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Lists one account's plazos fijos created up to and including fechaHasta, optionally by
    ''' visado state, with bank and account columns.
    ''' </summary>
    Public Function getPlazos_Fijos_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Long,
                                                                          ByVal fechaHasta As String,
                                                                          ByVal strVisado As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "to_char(pf.fec_visado_plazo_fijo,'dd/MM/yyyy') AS ""Visado"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        ' The account condition is unconditional here. Passing 0 filters on fk_id_cuenta_bancaria
        ' = 0 instead of returning all accounts.
        query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        ' The cutoff is the end of the given day, so rows created on that day are included.
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (pf.fec_plazo_fijo <= '" & fechaHasta & "') "
        End If

        query += "ORDER BY pf.fec_plazo_fijo"

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Acreditado counterpart of the HastaFecha listing. For one account it returns plazos fijos
    ''' with an acreditado visado date whose maturity falls by the end of fechaHasta, with interest.
    ''' </summary>
    Public Function getPlazos_Fijos_Acreditados_x_idCuentaBancaria_HastaFecha_DataSet(ByVal idCuentaBancaria As Long,
                                                                          ByVal fechaHasta As String,
                                                                          ByVal strVisado As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "to_char(pf.fec_visado_plazo_fijo,'dd/MM/yyyy') AS ""Visado"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "pf.imp_intereses AS ""Intereses"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        ' This is the fixed acreditado condition. The optional strVisado condition that follows
        ' tests the plain visado date.
        query += "AND (pf.fec_visado_acreditado_plazo_fijo IS NOT NULL) "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            ' The bound applies to the maturity date, and the results are ordered by maturity too.
            query += "AND (pf.fec_venc_plazo_fijo <= '" & fechaHasta & "') "
        End If

        query += "ORDER BY pf.fec_venc_plazo_fijo"

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Lists one account's plazos fijos created within an inclusive day range, optionally by visado
    ''' state. Passing 0 as the account matches only fk 0.
    ''' </summary>
    Public Function getPlazos_Fijos_x_idCuentaBancaria_EntreFecha_DataSet(ByVal idCuentaBancaria As Long, _
                                                                          ByVal fechaDesde As String, _
                                                                          ByVal fechaHasta As String, _
                                                                          ByVal strVisado As String) As DataSet
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "pf.id_plazo_fijo AS ""ID"", "
        query += "pf.fec_plazo_fijo AS ""Fecha"", "
        query += "pf.fec_venc_plazo_fijo AS ""Vencimiento"", "
        query += "to_char(pf.fec_visado_plazo_fijo,'dd/MM/yyyy') AS ""Visado"", "
        query += "pf.imp_plazo_fijo AS ""Importe"", "
        query += "b.des_banco AS ""Banco"", "
        query += "cb.nro_cuenta_bancaria AS ""Cuenta"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb, "
        query += "Bancos AS b "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND cb.fk_id_banco = b.id_banco "
        query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        ' If either bound is empty, no date condition is added and all of the account's rows are
        ' returned.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (pf.fec_plazo_fijo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        query += "ORDER BY pf.fec_plazo_fijo"

        Dim mDataSet = conPostgreSQL.consultas_DataSet(query)

        Return mDataSet
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums imp_plazo_fijo over all accounts for plazos fijos created within the range. Without
    ''' both bounds, it sums everything that has a valid account.
    ''' </summary>
    Public Function traerImportePLazosFijos_EntreFecha(ByVal fechaDesde As String, _
                                                      ByVal fechaHasta As String) As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' SUM without GROUP BY always produces exactly one row, holding NULL when no rows match.
        ' So the result reaches obtenerNumeroNoNulo rather than the Else branch.
        query += "SUM(pf.imp_plazo_fijo) "
        query += "AS Importe "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        ' Both ends are expanded to full days. For example, the same date passed twice covers
        ' 00:00:00 to 23:59:59 of that one day.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

            query += "AND (pf.fec_plazo_fijo BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If

        ' consultas loads the rows into the connection object, and estaVacio and getCampo then
        ' read from it while it is still open.
        conPostgreSQL.consultas(query)

        ' Assigning to the function name sets the return value. The Finally then closes the
        ' connection before the function returns.
        If Not conPostgreSQL.estaVacio Then
            traerImportePLazosFijos_EntreFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportePLazosFijos_EntreFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums imp_plazo_fijo, optionally by account and visado state, for plazos fijos created
    ''' strictly before fechaHasta.
    ''' </summary>
    Public Function traerImportePlazos_Fijos_HastaFecha(Optional ByVal idCuentaBancaria As Long = 0, _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal strVisado As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "SUM(pf.imp_plazo_fijo) "
        query += "AS Importe "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        ' Zero skips the account condition, so the total covers every account.
        If idCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        ' Unlike the ConciliacionBancaria totals, this bound is midnight at the start of the given
        ' day with a strict <. Rows created on fechaHasta itself are therefore excluded.
        If fechaHasta <> "" Then
            ' For example, a given day D becomes "D 00:00:00", and a row created at 10:00 on D is
            ' not counted.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            query += "AND (pf.fec_plazo_fijo < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImportePlazos_Fijos_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportePlazos_Fijos_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Sums principal plus interest of acreditado plazos fijos, optionally by account and visado
    ''' state, whose maturity is strictly before the start of fechaHasta.
    ''' </summary>
    Public Function traerImportePlazos_Fijos_Acreditados_HastaFecha(Optional ByVal idCuentaBancaria As Long = 0, _
                                                        Optional ByVal fechaHasta As String = "", _
                                                        Optional ByVal strVisado As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        ' The addition is done per row before summing. A row with NULL imp_intereses gives NULL,
        ' and SUM skips it, so its principal is not counted either.
        query += "SUM(pf.imp_plazo_fijo + pf.imp_intereses) "
        query += "AS Importe "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND (pf.fec_visado_acreditado_plazo_fijo IS NOT NULL) "
        If strVisado <> "" Then
            Select Case strVisado
                Case "VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NOT NULL) "
                Case "NO VISADOS"
                    query += "AND (pf.fec_visado_plazo_fijo IS NULL) "
                Case Else

            End Select
        End If
        If idCuentaBancaria <> 0 Then
            query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        End If

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 00:00:00"
            ' The bound is on the maturity date and is exclusive of the given day, which mirrors
            ' the non-acreditado HastaFecha total.
            query += "AND (pf.fec_venc_plazo_fijo < '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImportePlazos_Fijos_Acreditados_HastaFecha = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportePlazos_Fijos_Acreditados_HastaFecha = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums one account's imp_plazo_fijo for plazos fijos created up to the end of fechaHasta. An
    ''' empty fechaHasta sums all of the account's rows.
    ''' </summary>
    Public Function traerImportePlazos_Fijos_HastaFechaConciliacionBancaria(ByVal idCuentaBancaria As Long, _
                                                        Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "SUM(pf.imp_plazo_fijo) "
        query += "AS Importe "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "

        If fechaHasta <> "" Then
            ' 23:59:59 with <= includes the whole given day. This differs from
            ' traerImportePlazos_Fijos_HastaFecha, which stops before the day starts.
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (pf.fec_plazo_fijo <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImportePlazos_Fijos_HastaFechaConciliacionBancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportePlazos_Fijos_HastaFechaConciliacionBancaria = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums one account's principal plus interest for acreditado plazos fijos whose maturity falls
    ''' by the end of fechaHasta.
    ''' </summary>
    Public Function traerImportePlazos_Fijos_Acreditados_HastaFechaConciliacionBancaria(ByVal idCuentaBancaria As Long, _
                                                        Optional ByVal fechaHasta As String = "") As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "SUM(pf.imp_plazo_fijo + pf.imp_intereses) "
        ' The alias is written with double quotes here, while the other totals leave Importe
        ' unquoted. PostgreSQL keeps the quoted name's case and lowercases unquoted ones.
        query += "AS ""Importe"" "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query += "AND pf.fk_id_cuenta_bancaria = " & idCuentaBancaria & " "
        query += "AND (pf.fec_visado_acreditado_plazo_fijo IS NOT NULL) "

        If fechaHasta <> "" Then
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query += "AND (pf.fec_venc_plazo_fijo <= '" & fechaHasta & "') "
        End If

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImportePlazos_Fijos_Acreditados_HastaFechaConciliacionBancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportePlazos_Fijos_Acreditados_HastaFechaConciliacionBancaria = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Sums imp_plazo_fijo over every plazo fijo linked to an existing bank account, with no date,
    ''' account or visado filter.
    ''' </summary>
    Public Function traerImportePlazos_Fijos_aCuentasBancarias() As Double
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "SELECT "
        query += "SUM(pf.imp_plazo_fijo) "
        query += "AS Importe "
        query += "FROM plazos_fijos AS pf, "
        query += "Cuentas_Bancarias AS cb "
        ' The join is the only condition, so rows without a matching account are left out of the
        ' total.
        query += "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "

        conPostgreSQL.consultas(query)

        If Not conPostgreSQL.estaVacio Then
            traerImportePlazos_Fijos_aCuentasBancarias = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            traerImportePlazos_Fijos_aCuentasBancarias = 0
        End If

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    '###################################################################################################################
    Public Function getid_cheque() As Long
        '###################################################################################################################
        getid_cheque = conPostgreSQL.getCampo("id_cheque")
    End Function

    '###################################################################################################
    Public Function siguiente() As Boolean
        '###################################################################################################################
        siguiente = conPostgreSQL.Siguiente
    End Function

    '###################################################################################################
    Public Function estaVacio() As Boolean
        '###################################################################################################################
        estaVacio = conPostgreSQL.estaVacio
    End Function

    '###################################################################################################################
    Public Sub primero()
        '###################################################################################################################
        conPostgreSQL.Primero()
    End Sub

    '###################################################################################################################
    Public Function CantidadRegistros() As Long
        '###################################################################################################################
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
