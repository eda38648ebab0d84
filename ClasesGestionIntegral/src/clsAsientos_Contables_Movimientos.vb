' Reads accounting entry movements from PostgreSQL: the highest movement id, movement lists
' filtered in several ways, and a summed amount for a month range. Each query method assigns a new
' clsConectarPostgreSQL to conPostgreSQL, opens it, builds SQL text in the shared query field,
' runs it and closes the connection. The navigation methods at the end (siguiente, estaVacio,
' primero, CantidadRegistros) act on whatever conPostgreSQL currently holds, so they are
' meaningful only after a call that leaves its result on that object. Filter values are joined
' into the SQL text, and single quotes in text filters are doubled first.
Imports ClasesConexionGestionIntegral

Public Class clsAsientos_Contables_Movimientos

    ''' <summary>
    ''' Reused by every query method and rebuilt from scratch on each call, so it only holds the SQL
    ''' of the most recent call.
    ''' </summary>
    Private query As String
    ''' <summary>
    ''' Used only by getImporteAsientosPlanillaGastos_EntreMesAno to turn the summed amount into a
    ''' number.
    ''' </summary>
    Private util As clsUtilidades

    Sub New()

        util = New clsUtilidades()
    End Sub

    Public Function MaximoValor() As String

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' MAX over an empty table returns one row whose value is NULL, not an empty result.
        query = "SELECT MAX(id_asiento_contable_movimiento) AS ""idAsientoContableMovimiento"" FROM asientos_contables_movimientos"
        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()
        ' The column is read by the alias set in the SELECT, so the alias and this name must stay
        ' identical.
        Return conPostgreSQL.getCampo("idAsientoContableMovimiento")
    End Function

    ''' <summary>
    ''' Empty strings and a zero account id mean "no filter". The date range applies only when both
    ''' dates are given; a single date is ignored.
    ''' </summary>
    Public Function getAsientosContablesMovimientos_DataSet(Optional ByVal fechaDesde As String = "",
                                               Optional ByVal fechaHasta As String = "",
                                               Optional ByVal FiltroDetalle As String = "",
                                               Optional ByVal FiltroObs As String = "",
                                               Optional ByVal FiltroIDPlanDeCuenta As Long = 0) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' CDate also runs inside this block, so a date string that cannot be parsed still reaches
        ' the Finally and closes the connection.
        Try
        query = "SELECT ac.id_asiento_contable AS ""ID"", "
        query &= "ac.fec_asiento_contable AS ""Fecha"", "
        query &= "pc.cod_plan_de_cuenta AS ""Código"", "
        query &= "pc.des_plan_de_cuenta AS ""Plan"", "
        query &= "ac.des_asiento_contable AS ""Detalle"", "
        query &= "acm.imp_asiento_contable_movimiento AS ""Importe"", "
        query &= "ac.nro_grupo_asiento_contable AS ""Número"", "
        query &= "acm.es_debe AS ""Debe"", "
        query &= "acm.es_haber AS ""Haber"", "
        query &= "acm.obs_asiento_contable_movimiento AS ""Observaciones"", "
        query &= "o.des_operario  AS ""Usuario"" "
        query &= "FROM asientos_contables_movimientos AS acm, "
        query &= "asientos_contables AS ac, "
        query &= "operarios AS o, "
        query &= "planes_de_cuentas AS pc "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND ac.fk_id_operario = o.id_operario "
        query &= "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        If FiltroIDPlanDeCuenta <> 0 Then
            query &= "AND (acm.fk_id_plan_de_cuenta = " & FiltroIDPlanDeCuenta & ") "
        End If
        If FiltroDetalle <> "" Then
            ' Quotes are doubled and the text is wrapped in % to make a case-insensitive substring
            ' match, e.g. caja'1 becomes %caja''1%.
            FiltroDetalle = "%" & Replace(FiltroDetalle, "'", "''") & "%"
            query &= "AND (ac.des_asiento_contable ILIKE '" & FiltroDetalle & "') "
        End If
        If FiltroObs <> "" Then
            FiltroObs = "%" & Replace(FiltroObs, "'", "''") & "%"
            query &= "AND (acm.obs_asiento_contable_movimiento ILIKE '" & FiltroObs & "') "
        End If
        If fechaDesde <> "" And fechaHasta <> "" Then
            ' The two bounds cover whole days, from the first second of fechaDesde to the last
            ' second of fechaHasta, whatever time parts the inputs had.
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (ac.fec_asiento_contable BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        ' The GROUP BY includes the movement id, so two movements with identical visible values
        ' still come back as separate rows.
        query &= "GROUP BY "
        query &= "ac.id_asiento_contable, "
        query &= "ac.fec_asiento_contable, "
        query &= "pc.cod_plan_de_cuenta, "
        query &= "pc.des_plan_de_cuenta, "
        query &= "ac.des_asiento_contable, "
        query &= "acm.imp_asiento_contable_movimiento, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "acm.es_debe, "
        query &= "acm.es_haber, "
        query &= "acm.id_asiento_contable_movimiento, "
        query &= "acm.obs_asiento_contable_movimiento, "
        query &= "o.des_operario "
        query &= "ORDER BY "
        query &= "ac.fec_asiento_contable, "
        query &= "ac.nro_grupo_asiento_contable, "
        query &= "ac.id_asiento_contable,"
        query &= "acm.id_asiento_contable_movimiento "
        getAsientosContablesMovimientos_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Returns the lines of one entry, including the account id, ordered by date and then movement
    ''' id.
    ''' </summary>
    Public Function getAsientosContablesMovimientos_x_AsientoContable_DataSet(ByVal idAsientoContable As Long) As DataSet

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT acm.id_asiento_contable_movimiento AS ""ID"", "
        query &= "ac.fec_asiento_contable AS ""Fecha"", "
        query &= "pc.id_plan_de_cuenta AS ""IDPlanDeCuenta"", "
        query &= "pc.cod_plan_de_cuenta AS ""Código"", "
        query &= "pc.des_plan_de_cuenta AS ""Plan"", "
        query &= "acm.imp_asiento_contable_movimiento AS ""Importe"", "
        query &= "acm.es_debe AS ""Debe"", "
        query &= "acm.es_haber AS ""Haber"", "
        query &= "acm.obs_asiento_contable_movimiento AS ""Observaciones"" "
        query &= "FROM asientos_contables_movimientos AS acm, "
        query &= "asientos_contables AS ac, "
        query &= "operarios AS o, "
        query &= "planes_de_cuentas AS pc "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND ac.fk_id_operario = o.id_operario "
        query &= "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query &= "AND ac.id_asiento_contable = " & idAsientoContable & " "
        query &= "ORDER BY "
        query &= "ac.fec_asiento_contable, "
        query &= "acm.id_asiento_contable_movimiento "
        getAsientosContablesMovimientos_x_AsientoContable_DataSet = conPostgreSQL.consultas_DataSet(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Sums movement amounts for non-manual entries in a month/year range, for accounts whose
    ''' expense-sheet description equals strDesPlanillaGasto.
    ''' </summary>
    Public Function getImporteAsientosPlanillaGastos_EntreMesAno(ByVal MesDesde As Integer,
                                                              ByVal AnioDesde As Integer,
                                                              ByVal MesHasta As Integer,
                                                              ByVal AnioHasta As Integer,
                                                              ByVal strDesPlanillaGasto As String,
                                                              ByVal esDebe As Boolean,
                                                              ByVal esHaber As Boolean,
                                                              ByVal esGrupo As Boolean) As Double

        Dim rta As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "SUM(acm.imp_asiento_contable_movimiento) "
        query &= "AS ""Importe"" "
        query &= "FROM asientos_contables_movimientos AS acm, "
        query &= "asientos_contables AS ac, "
        query &= "planes_de_cuentas AS pc "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' Rows with manual = True are left out of the sum.
        query &= "AND ac.manual = False "
        ' esGrupo chooses which account column is compared: des_planilla_gasto when False,
        ' des_planilla_gasto_grupo when True.
        If esGrupo = False Then
            query &= "AND pc.des_planilla_gasto = '" & Replace(strDesPlanillaGasto, "'", "''") & "' "
        Else
            query &= "AND pc.des_planilla_gasto_grupo = '" & Replace(strDesPlanillaGasto, "'", "''") & "' "
        End If
        ' The Boolean parameters are concatenated as True or False, which PostgreSQL reads as
        ' boolean literals.
        query &= "AND acm.es_debe = " & esDebe & " "
        query &= "AND acm.es_haber = " & esHaber & " "
        ' A row passes the lower bound if its year is later than AnioDesde, or if it is in
        ' AnioDesde with month at least MesDesde. The upper bound mirrors this. For month 11 of
        ' year Y through month 2 of Y+1, month 1 of Y+1 passes both bounds, while month 3 of Y+1
        ' fails the upper one.
        query &= "AND ((date_part('year', ac.fec_asiento_contable) > " & AnioDesde & ") "
        query &= "OR (date_part('month', ac.fec_asiento_contable) >= " & MesDesde & " "
        query &= "AND date_part('year', ac.fec_asiento_contable) >= " & AnioDesde & ")) "
        query &= "AND ((date_part('year', ac.fec_asiento_contable) < " & AnioHasta & ") "
        query &= "OR (date_part('month', ac.fec_asiento_contable) <= " & MesHasta & " "
        query &= "AND date_part('year', ac.fec_asiento_contable) <= " & AnioHasta & ")) "

        conPostgreSQL.consultas(query)
        ' SUM with no matching rows still yields one row holding NULL, which is why the field goes
        ' through obtenerNumeroNoNulo. The 0 branch covers an empty result.
        If conPostgreSQL.estaVacio = False Then
            rta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("Importe"))
        Else
            rta = 0
        End If
        conPostgreSQL.closeConection()

        Return rta
    End Function

    ''' <summary>
    ''' Lists the movements of one account, or of all accounts when idPlanDeCuenta is 0, for a
    ''' ledger-style view with separate Debe and Haber columns.
    ''' </summary>
    Public Function getAsientosContablesMovimientos_x_PlanDeCuenta_DataSet(Optional ByVal fechaDesde As String = "",
                                                                           Optional ByVal fechaHasta As String = "",
                                                                           Optional ByVal idPlanDeCuenta As Long = 0) As DataSet
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        query = "SELECT ac.id_asiento_contable AS ""ID"", "
        query &= "ac.fec_asiento_contable AS ""Fecha"", "
        query &= "ac.des_asiento_contable AS ""Detalle"", "
        ' Each scalar subquery returns the row's amount when its flag is true and NULL otherwise,
        ' so a row fills Debe, Haber, or neither.
        query &= "(SELECT acm.imp_asiento_contable_movimiento WHERE acm.es_debe = true) AS ""Debe"", "
        query &= "(SELECT acm.imp_asiento_contable_movimiento WHERE acm.es_haber = true) AS ""Haber"", "
        ' Saldo is 0.0 on every row; the query computes no balance.
        query &= "0.0 AS ""Saldo"", "
        query &= "acm.obs_asiento_contable_movimiento AS ""Observaciones"" "
        query &= "FROM asientos_contables_movimientos AS acm, "
        query &= "asientos_contables AS ac, "
        query &= "operarios AS o, "
        query &= "planes_de_cuentas AS pc "
        query &= "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query &= "AND ac.fk_id_operario = o.id_operario "
        query &= "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        If idPlanDeCuenta <> 0 Then
            query &= "AND pc.id_plan_de_cuenta = " & idPlanDeCuenta & " "
        End If
        ' As in the general listing, the date filter needs both bounds and spans whole days.
        If fechaDesde <> "" And fechaHasta <> "" Then
            fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
            fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"
            query &= "AND (ac.fec_asiento_contable BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "
        End If
        query &= "ORDER BY "
        query &= "ac.fec_asiento_contable, "
        query &= "acm.id_asiento_contable_movimiento "
        getAsientosContablesMovimientos_x_PlanDeCuenta_DataSet = conPostgreSQL.consultas_DataSet(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Advances the row cursor of the connection object currently held in conPostgreSQL.
    ''' </summary>
    Public Function siguiente() As Boolean
        siguiente = conPostgreSQL.Siguiente
    End Function

    Public Function estaVacio() As Boolean
        estaVacio = conPostgreSQL.estaVacio
    End Function

    Public Sub primero()
        conPostgreSQL.Primero()
    End Sub

    ''' <summary>
    ''' Row count of the result currently held by conPostgreSQL, which reflects the most recent
    ''' query run through it.
    ''' </summary>
    Public Function CantidadRegistros() As Long
        CantidadRegistros = conPostgreSQL.TotalFilas
    End Function

End Class
