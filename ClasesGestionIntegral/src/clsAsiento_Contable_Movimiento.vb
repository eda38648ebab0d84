' Stores rows of asientos_contables_movimientos in PostgreSQL. Each row is a debe or haber line of
' an accounting entry, and every SQL statement is built by hand as text. Setters normalise values
' into string fields. guardar and actualizar convert those strings back with CDbl, CBool and CLng
' while building the INSERT or UPDATE. The two loaders join the entry, its operario and its plan
' de cuenta, copy the row into the same fields and add read-only descriptions that the getters
' return. Each database method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it,
' runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsAsiento_Contable_Movimiento

    ''' <summary>
    ''' util provides obtenerValorNoNulo, which is applied to every column the two loaders read.
    ''' </summary>
    Dim util As New clsUtilidades

    Private MensajedeError As String

    ''' <summary>
    ''' query is shared by every database method. Each method starts it with a plain assignment
    ''' rather than &amp;, so no text from an earlier call survives into the next statement.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' All values are kept as strings. The Boolean setters store "True" or "False" through implicit
    ''' conversion, and CBool reads that text back when the SQL is built.
    ''' </summary>
    Private v_id_asiento_contable_movimiento As String
    Private v_imp_asiento_contable_movimiento As String
    Private v_es_debe As String
    Private v_es_haber As String
    Private v_fk_id_asiento_contable As String
    Private v_obs_asiento_contable_movimiento As String
    Private v_fk_id_plan_de_cuenta As String

    ''' <summary>
    ''' These six fields are filled only by getAsientoContableMovimiento and the date-range lookup.
    ''' No setter writes them and nuevoAsientoContableMovimiento does not clear them, so after a
    ''' reset they still hold the values from the previous load.
    ''' </summary>
    Private v_des_plan_de_cuenta As String
    Private v_cod_plan_de_cuenta As String
    Private v_fec_asiento_contable As String
    Private v_des_asiento_contable As String
    Private v_nro_grupo_asiento_contable As String
    Private v_des_operario As String


    ''' <summary>
    ''' Resets the writable fields before a new movement is composed. Both flags become "False", so
    ''' CBool still works on them. The amount and both foreign keys become empty strings, so setimp,
    ''' setfk_id_asiento_contable and setfk_id_plan_de_cuenta must be called before saving, because
    ''' CDbl or CLng of "" raises InvalidCastException.
    ''' </summary>
    Sub nuevoAsientoContableMovimiento()

        v_id_asiento_contable_movimiento = ""
        v_imp_asiento_contable_movimiento = ""
        v_es_debe = "False"
        v_es_haber = "False"
        v_fk_id_plan_de_cuenta = ""
        v_fk_id_asiento_contable = ""
        v_obs_asiento_contable_movimiento = ""

    End Sub

    ''' <summary>
    ''' Inserts the current field values as a new row and returns what insercion reports. The id
    ''' column is left out, so the database assigns the key, and the new id is not read back into
    ''' v_id_asiento_contable_movimiento.
    ''' </summary>
    Function guardarAsientoContableMovimiento() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO asientos_contables_movimientos "
        query = query & "(imp_asiento_contable_movimiento, "
        query = query & "obs_asiento_contable_movimiento, "
        query = query & "es_debe, "
        query = query & "es_haber, "
        query = query & "fk_id_asiento_contable, "
        query = query & "fk_id_plan_de_cuenta) "

        ' The amount is written with the invariant culture, so this SQL number literal always
        ' uses a period as decimal separator. Amounts set through setimp already carry at
        ' most two decimals, so three places add no rounding.
        query = query & "VALUES (" & CDbl(v_imp_asiento_contable_movimiento).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The observation is upper-cased again and every single quote is doubled so the text stays
        ' inside the SQL string literal. For example, d'alba is written as 'D''ALBA'.
        query = query & "'" & v_obs_asiento_contable_movimiento.ToUpper.Replace("'", "''") & "', "
        ' CBool turns the stored "True" or "False" into a Boolean, and concatenation writes True
        ' or False, which PostgreSQL accepts as boolean literals.
        query = query & CBool(v_es_debe) & ", "
        query = query & CBool(v_es_haber) & ", "
        ' CLng makes both keys go in as plain integers. A non-numeric key raises an exception
        ' here, before insercion is called.
        query = query & CLng(v_fk_id_asiento_contable) & ", "
        query = query & CLng(v_fk_id_plan_de_cuenta) & ") "

        guardarAsientoContableMovimiento = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Overwrites the side flags, account, amount and observation of the row whose id is idMov, and
    ''' returns what actualizacion reports. fk_id_asiento_contable is not in the SET list, so a
    ''' movement stays attached to its entry. The amount and the account key must convert, as in
    ''' guardar.
    ''' </summary>
    Function actualizarAsientoContableMovimiento(idMov As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE asientos_contables_movimientos "
        query = query & "SET "
        query = query & "es_debe = " & CBool(v_es_debe) & ", "
        query = query & "es_haber = " & CBool(v_es_haber) & ", "
        query = query & "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        ' The amount is written with two decimals in the invariant culture, so the literal uses a
        ' period whatever the regional settings are. For example, an amount of 1250.5 is written
        ' as 1250.50.
        query = query & "imp_asiento_contable_movimiento = " & CDbl(v_imp_asiento_contable_movimiento).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "obs_asiento_contable_movimiento = '" & v_obs_asiento_contable_movimiento.ToUpper.Replace("'", "''") & "' "
        ' idMov is a Long, so this concatenation can only produce digits and an optional minus
        ' sign.
        query = query & "WHERE (id_asiento_contable_movimiento = " & idMov & ")"

        actualizarAsientoContableMovimiento = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns whether the given account has at least one movement whose entry date falls inside
    ''' the day range, both days included. When it finds one, it loads that movement and its joined
    ''' descriptions into the fields. The four tables are joined in the WHERE clause, so a movement
    ''' whose entry has no matching operario or account row is not counted.
    ''' </summary>
    Function existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas(idPlanDeCuenta As Long, fechaDesde As String, fechaHasta As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Try begins right after the connection is opened, so the Finally closes it even when
        ' CDate rejects a date string or the query raises an error.
        Try

        query = "SELECT acm.id_asiento_contable_movimiento, "
        query = query & "acm.imp_asiento_contable_movimiento, "
        query = query & "acm.obs_asiento_contable_movimiento, "
        query = query & "acm.fk_id_asiento_contable, "
        query = query & "ac.fec_asiento_contable, "
        query = query & "ac.des_asiento_contable, "
        query = query & "ac.nro_grupo_asiento_contable, "
        query = query & "acm.es_debe, "
        query = query & "acm.es_haber, "
        query = query & "acm.fk_id_plan_de_cuenta, "
        query = query & "pc.cod_plan_de_cuenta, "
        query = query & "pc.des_plan_de_cuenta, "
        query = query & "o.des_operario "
        query = query & "FROM asientos_contables_movimientos AS acm, "
        query = query & "asientos_contables AS ac, "
        query = query & "operarios AS o, "
        query = query & "planes_de_cuentas AS pc "
        query = query & "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query = query & "AND ac.fk_id_operario = o.id_operario "
        query = query & "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query = query & "AND pc.id_plan_de_cuenta = " & CStr(idPlanDeCuenta) & " "

        ' CDate parses with the current culture and drops any time part. The start day gets
        ' 00:00:00 and the end day gets 23:59:59, so passing the same day twice covers that whole
        ' day.
        fechaDesde = Format(CDate(fechaDesde), "yyyy-MM-dd") & " 00:00:00"
        fechaHasta = Format(CDate(fechaHasta), "yyyy-MM-dd") & " 23:59:59"

        query = query & "AND (ac.fec_asiento_contable BETWEEN '" & fechaDesde & "' AND '" & fechaHasta & "') "

        conPostgreSQL.consultas(query)

        ' When nothing matches, the fields keep their previous contents, and only the False return
        ' value shows that no row was found.
        If conPostgreSQL.estaVacio() Then
            existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas = False
        Else

            ' The query has no ORDER BY, so when several movements match, the SQL does not fix
            ' which one is copied into the fields.
            v_id_asiento_contable_movimiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable_movimiento"))
            v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
            v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
            v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
            v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))
            v_es_debe = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_debe"))
            v_es_haber = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_haber"))
            v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
            v_fk_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_asiento_contable"))
            v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
            v_imp_asiento_contable_movimiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_asiento_contable_movimiento"))
            v_obs_asiento_contable_movimiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_asiento_contable_movimiento"))
            v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))

            existeAsientoContableMovimiento_x_PlanDeCuenta_entreFechas = True

        End If
        Finally
        conPostgreSQL.closeConection()
        End Try

    End Function

    ''' <summary>
    ''' Upper-cases the observation and then replaces vowels with acute accents by plain ones, so
    ''' "Revisión café" is stored as "REVISION CAFE". Letters such as Ñ or Ü pass through unchanged.
    ''' The ToUpper applied again in guardar and actualizar leaves this result as it is.
    ''' </summary>
    Sub setobs_asiento_contable_movimiento(obs_asiento_contable_movimiento As String)
        v_obs_asiento_contable_movimiento = obs_asiento_contable_movimiento.ToUpper
        v_obs_asiento_contable_movimiento = v_obs_asiento_contable_movimiento.Replace("Á", "A").Replace("É", "E").Replace("Í", "I").Replace("Ó", "O").Replace("Ú", "U")
        v_obs_asiento_contable_movimiento = v_obs_asiento_contable_movimiento.Replace("á", "A").Replace("é", "E").Replace("í", "I").Replace("ó", "O").Replace("ú", "U")
    End Sub

    ''' <summary>
    ''' Rounds the amount to two decimals by passing it through Format "0.00" and CDbl, both in the
    ''' current culture, then drops the sign with Math.Abs. For example, -1250.5 becomes 1250.5, so
    ''' only es_debe and es_haber show the side of the movement. Empty or non-numeric input makes
    ''' CDbl raise InvalidCastException.
    ''' </summary>
    Sub setimp_asiento_contable_movimiento(imp_asiento_contable_movimiento As String)
        v_imp_asiento_contable_movimiento = Math.Abs(CDbl(Format(CDbl(imp_asiento_contable_movimiento), "0.00")))
    End Sub

    ''' <summary>
    ''' The key is stored exactly as given and is checked only when guardar applies CLng to it.
    ''' </summary>
    Sub setfk_id_asiento_contable(fk_id_asiento_contable As String)
        v_fk_id_asiento_contable = fk_id_asiento_contable
    End Sub

    ''' <summary>
    ''' The two flags are set independently, and the class does not check one against the other
    ''' before writing them.
    ''' </summary>
    Sub setes_debe(es_debe As Boolean)
        v_es_debe = es_debe
    End Sub

    Sub setes_haber(es_haber As Boolean)
        v_es_haber = es_haber
    End Sub

    ''' <summary>
    ''' The account key is stored as given and is checked only when guardar or actualizar apply CLng
    ''' to it.
    ''' </summary>
    Sub setfk_id_plan_de_cuenta(fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    ''' <summary>
    ''' After a setter, the getters return the normalised text. After a load, they return the column
    ''' values as passed through obtenerValorNoNulo.
    ''' </summary>
    Function getobs_asiento_contable_movimiento() As String
        getobs_asiento_contable_movimiento = v_obs_asiento_contable_movimiento
    End Function

    Function getid_asiento_contable_movimiento() As String
        getid_asiento_contable_movimiento = v_id_asiento_contable_movimiento
    End Function

    Function getfk_id_plan_de_cuenta() As String
        getfk_id_plan_de_cuenta = v_fk_id_plan_de_cuenta
    End Function

    ''' <summary>
    ''' This getter and the cod, fec, des, nro_grupo and operario getters return values that only
    ''' the two loaders set.
    ''' </summary>
    Function getdes_plan_de_cuenta() As String
        getdes_plan_de_cuenta = v_des_plan_de_cuenta
    End Function

    Function getfk_id_asiento_contable() As String
        getfk_id_asiento_contable = v_fk_id_asiento_contable
    End Function

    Function getcod_plan_de_cuenta() As String
        getcod_plan_de_cuenta = v_cod_plan_de_cuenta
    End Function

    ''' <summary>
    ''' After setimp, this is the unsigned amount rounded to two decimals. After a load, it is the
    ''' stored column value.
    ''' </summary>
    Function getimp_asiento_contable_movimiento() As String
        getimp_asiento_contable_movimiento = v_imp_asiento_contable_movimiento
    End Function

    ''' <summary>
    ''' Returns "True" or "False" after setes_haber, or the loaded column value after a lookup.
    ''' </summary>
    Function getes_haber() As String
        getes_haber = v_es_haber
    End Function

    Function getes_debe() As String
        getes_debe = v_es_debe
    End Function

    Function getfec_asiento_contable() As String
        getfec_asiento_contable = v_fec_asiento_contable
    End Function

    Function getdes_asiento_contable() As String
        getdes_asiento_contable = v_des_asiento_contable
    End Function

    Function getnro_grupo_asiento_contable() As String
        getnro_grupo_asiento_contable = v_nro_grupo_asiento_contable
    End Function

    Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    ''' <summary>
    ''' Loads one movement by id, using the same four-table join as the date-range lookup, and
    ''' copies every column into the fields. It has no estaVacio check and no Try block, so callers
    ''' should pass an id that exists and has matching entry, operario and account rows.
    ''' </summary>
    Sub getAsientoContableMovimiento(idAsientoContableMovimiento As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT acm.id_asiento_contable_movimiento, "
        query = query & "acm.imp_asiento_contable_movimiento, "
        query = query & "acm.obs_asiento_contable_movimiento, "
        query = query & "acm.fk_id_asiento_contable, "
        query = query & "ac.fec_asiento_contable, "
        query = query & "ac.des_asiento_contable, "
        query = query & "ac.nro_grupo_asiento_contable, "
        query = query & "acm.es_debe, "
        query = query & "acm.es_haber, "
        query = query & "acm.fk_id_plan_de_cuenta, "
        query = query & "pc.cod_plan_de_cuenta, "
        query = query & "pc.des_plan_de_cuenta, "
        query = query & "o.des_operario "
        query = query & "FROM asientos_contables_movimientos AS acm, "
        query = query & "asientos_contables AS ac, "
        query = query & "operarios AS o, "
        query = query & "planes_de_cuentas AS pc "
        query = query & "WHERE acm.fk_id_asiento_contable = ac.id_asiento_contable "
        query = query & "AND ac.fk_id_operario = o.id_operario "
        query = query & "AND acm.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query = query & "AND acm.id_asiento_contable_movimiento = " & CStr(idAsientoContableMovimiento) & " "

        conPostgreSQL.consultas(query)
        ' closeConection runs here, before the getCampo calls below. The date-range lookup does
        ' the opposite: it reads the columns first and closes the connection in its Finally.
        conPostgreSQL.closeConection()

        v_id_asiento_contable_movimiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_asiento_contable_movimiento"))
        v_des_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_asiento_contable"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))
        v_es_debe = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_debe"))
        v_es_haber = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_haber"))
        v_fec_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_asiento_contable"))
        v_fk_id_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_asiento_contable"))
        v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_imp_asiento_contable_movimiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_asiento_contable_movimiento"))
        v_obs_asiento_contable_movimiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_asiento_contable_movimiento"))

        v_nro_grupo_asiento_contable = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_grupo_asiento_contable"))

    End Sub

    ''' <summary>
    ''' Deletes one movement by its primary key and returns what eliminacion reports.
    ''' </summary>
    Function eliminarAsientoContableMovimiento(idAsientoContableMovimiento As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE (id_asiento_contable_movimiento = " & idAsientoContableMovimiento & ")"

        eliminarAsientoContableMovimiento = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes every movement of one entry by matching fk_id_asiento_contable directly. The
    ''' asientos_contables row itself is not touched.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idAsientoContable(idAsientoContable As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable = " & idAsientoContable & " "

        eliminarAsientoContableMovimiento_x_idAsientoContable = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' This and the following deletes use a subquery on asientos_contables. It collects every entry
    ''' whose named source column equals the argument, then deletes all movements of those entries,
    ''' so one call can clear the lines of several entries. The entries themselves remain.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idTransferenciaEntreCuentaBancaria(idTransferenciaEntreCuentaBancaria As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_transferencia_entre_cuenta_bancaria = " & CStr(idTransferenciaEntreCuentaBancaria) & ") "

        eliminarAsientoContableMovimiento_x_idTransferenciaEntreCuentaBancaria = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_deposito_efectivo_a_cuenta_bancaria, so it removes the lines of every entry
    ''' recorded for that cash deposit.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idDepositoEfectivo(idDepositoEfectivo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_deposito_efectivo_a_cuenta_bancaria = " & CStr(idDepositoEfectivo) & ") "

        eliminarAsientoContableMovimiento_x_idDepositoEfectivo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_extraccion_efectivo_de_cuenta_bancaria, the column that links entries to a
    ''' cash withdrawal.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idExtraccionEfectivo(idExtraccionEfectivo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_extraccion_efectivo_de_cuenta_bancaria = " & CStr(idExtraccionEfectivo) & ") "

        eliminarAsientoContableMovimiento_x_idExtraccionEfectivo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_plazo_fijo, so it removes the lines of all entries linked to that plazo fijo.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idPlazoFijo(idPlazoFijo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_plazo_fijo = " & CStr(idPlazoFijo) & ") "

        eliminarAsientoContableMovimiento_x_idPlazoFijo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_cheque, so it removes the lines of all entries linked to that cheque.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idCheque(idCheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_cheque = " & CStr(idCheque) & ") "

        eliminarAsientoContableMovimiento_x_idCheque = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_movimiento_cuenta_bancaria, the column that links entries to a bank account
    ''' movement.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idMovimientoCuentaBancaria(idMovimientoCuentaBancaria As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_movimiento_cuenta_bancaria = " & CStr(idMovimientoCuentaBancaria) & ") "

        eliminarAsientoContableMovimiento_x_idMovimientoCuentaBancaria = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Works differently from eliminarAsientoContableMovimiento_x_idAsientoContable. It matches
    ''' entries whose own fk_id_asiento_contable equals the argument, meaning entries that point at
    ''' that entry, and deletes their movements. The movements of the entry whose id is the argument
    ''' are kept.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_fkidAsientoContable(fkidAsientoContable As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_asiento_contable = " & CStr(fkidAsientoContable) & ") "

        eliminarAsientoContableMovimiento_x_fkidAsientoContable = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_ajuste_cuenta_corriente_cliente, so it removes the lines of all entries
    ''' linked to that customer account adjustment.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idAjusteCtaCteCliente(idAjusteCtaCteCliente As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_ajuste_cuenta_corriente_cliente = " & CStr(idAjusteCtaCteCliente) & ") "

        eliminarAsientoContableMovimiento_x_idAjusteCtaCteCliente = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_ajuste_cuenta_corriente_proveedor, the column that links entries to a
    ''' supplier account adjustment.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idAjusteCtaCteProveedor(idAjusteCtaCteProveedor As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_ajuste_cuenta_corriente_proveedor = " & CStr(idAjusteCtaCteProveedor) & ") "

        eliminarAsientoContableMovimiento_x_idAjusteCtaCteProveedor = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_movimiento_caja, so it removes the lines of all entries linked to that
    ''' cash-box movement.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idMovimientoCaja(idMovimientoCaja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_movimiento_caja = " & CStr(idMovimientoCaja) & ") "

        eliminarAsientoContableMovimiento_x_idMovimientoCaja = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_recibo, so it removes the lines of all entries linked to that receipt.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idRecibo(idRecibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_recibo = " & CStr(idRecibo) & ") "

        eliminarAsientoContableMovimiento_x_idRecibo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_pago, so it removes the lines of all entries linked to that payment.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idPago(idPago As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_pago = " & CStr(idPago) & ") "

        eliminarAsientoContableMovimiento_x_idPago = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_movimiento_fondo, so it removes the lines of all entries linked to that fund
    ''' movement.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idMovimientoFondo(idMovimientoFondo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_movimiento_fondo = " & CStr(idMovimientoFondo) & ") "

        eliminarAsientoContableMovimiento_x_idMovimientoFondo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_comprobante_venta, so it removes the lines of all entries linked to that
    ''' sales voucher.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idComprobanteVenta(idComprobanteVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_comprobante_venta = " & CStr(idComprobanteVenta) & ") "

        eliminarAsientoContableMovimiento_x_idComprobanteVenta = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Keyed on fk_id_comprobante_compra, so it removes the lines of all entries linked to that
    ''' purchase voucher. Like the other deletes, it returns what eliminacion reports.
    ''' </summary>
    Function eliminarAsientoContableMovimiento_x_idComprobanteCompra(idComprobanteCompra As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM asientos_contables_movimientos "
        query = query & "WHERE fk_id_asiento_contable IN "
        query = query & "(SELECT id_asiento_contable "
        query = query & "FROM asientos_contables "
        query = query & "WHERE fk_id_comprobante_compra = " & CStr(idComprobanteCompra) & ") "

        eliminarAsientoContableMovimiento_x_idComprobanteCompra = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

End Class
