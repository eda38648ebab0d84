' Holds one credit card movement as string fields and moves it to and from the
' movimientos_tarjeta_credito table. Setters fill the fields, guardar inserts them and actualizar
' overwrites an existing row by id. getMovimiento_Tarjeta_Credito loads one row joined to
' tarjetas_credito so the getters can return it. The state column is written by guardar from the
' setestado field and otherwise only by the two actualizarEstado methods, which write straight to
' the database. Each database method puts a fresh clsConectarPostgreSQL in conPostgreSQL, which is
' not a member of this class, runs one statement and closes it.
Option Strict On
Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Tarjeta_Credito

    Private util As clsUtilidades
    ''' <summary>
    ''' Filled only by existeMovimiento_Tarjeta_Credito when a duplicate number is found; callers
    ''' read it with getMensajedeError and reset it with limpiarMensajedeError.
    ''' </summary>
    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Every value is kept as a string and converted with CLng or CDbl only when a query or getter
    ''' needs a number, so a non-numeric value fails there rather than in its setter.
    ''' </summary>
    Private v_id_movimiento_tarjeta_credito As String
    Private v_nro_movimiento_tarjeta_credito As String
    Private v_imp_movimiento_tarjeta_credito As String
    Private v_obs_movimiento_tarjeta_credito As String
    Private v_fec_movimiento_tarjeta_credito As String
    Private v_estado_movimiento_tarjeta_credito As String
    Private v_fec_dep_movimiento_tarjeta_credito As String
    Private v_fk_id_tarjeta_credito As String
    ''' <summary>
    ''' Set only by getMovimiento_Tarjeta_Credito from the joined tarjetas_credito row;
    ''' nuevoMovimiento_Tarjeta_Credito does not clear it.
    ''' </summary>
    Private v_des_tarjeta_credito As String

    Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Blanks the movement fields before a new entry; numeric getters such as getid and getimp
    ''' throw on the empty strings until the fields are set again.
    ''' </summary>
    Public Sub nuevoMovimiento_Tarjeta_Credito()
        v_id_movimiento_tarjeta_credito = ""
        v_nro_movimiento_tarjeta_credito = ""
        v_fk_id_tarjeta_credito = ""
        v_obs_movimiento_tarjeta_credito = ""
        v_imp_movimiento_tarjeta_credito = ""
        v_fec_movimiento_tarjeta_credito = ""
        v_estado_movimiento_tarjeta_credito = ""
        v_fec_dep_movimiento_tarjeta_credito = ""
    End Sub

    ''' <summary>
    ''' Inserts the current fields as a new row and returns what insercion reports; the id and
    ''' deposit date columns are not written, so number, card, note, date, state and amount must be
    ''' set first.
    ''' </summary>
    Public Function guardarMovimiento_Tarjeta_Credito() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO movimientos_tarjeta_credito "
        query &= "(nro_movimiento_tarjeta_credito, "
        query &= "fk_id_tarjeta_credito, "
        query &= "obs_movimiento_tarjeta_credito, "
        query &= "fec_movimiento_tarjeta_credito, "
        query &= "estado_movimiento_tarjeta_credito, "
        query &= "imp_movimiento_tarjeta_credito) "
        ' Single quotes in free text are doubled, so O'Neil is written as O''Neil inside the SQL
        ' literal.
        query &= "VALUES ('" & Replace(v_nro_movimiento_tarjeta_credito, "'", "''") & "', "
        ' CLng turns the card id string into an unquoted integer; an empty or non-numeric value
        ' throws an InvalidCastException here.
        query &= CLng(v_fk_id_tarjeta_credito) & ", "
        query &= "'" & Replace(v_obs_movimiento_tarjeta_credito, "'", "''") & "', "
        ' setfec_movimiento_tarjeta_credito has already formatted this as yyyy-MM-dd HH:mm:ss, and
        ' it is inserted without further change.
        query &= "'" & v_fec_movimiento_tarjeta_credito & "', "
        query &= "'" & v_estado_movimiento_tarjeta_credito & "', "
        ' CDbl parses with the current culture and ToString(InvariantCulture) writes a dot
        ' decimal, so under a comma-decimal culture "1250,5" is emitted as 1250.5.
        query &= CDbl(v_imp_movimiento_tarjeta_credito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        Dim resultado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resultado
    End Function

    ''' <summary>
    ''' Overwrites number, amount, card, note and date of the row with the given id from the current
    ''' fields; state and deposit date stay as they are.
    ''' </summary>
    Public Function actualizarMovimiento_Tarjeta_Credito(ByVal idMovimientoTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE movimientos_tarjeta_credito "
        query &= "SET nro_movimiento_tarjeta_credito = '" & Replace(v_nro_movimiento_tarjeta_credito, "'", "''") & "', "
        query &= "imp_movimiento_tarjeta_credito = " & CDbl(v_imp_movimiento_tarjeta_credito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_tarjeta_credito = " & CLng(v_fk_id_tarjeta_credito) & ", "
        query &= "obs_movimiento_tarjeta_credito = '" & Replace(v_obs_movimiento_tarjeta_credito, "'", "''") & "', "
        query &= "fec_movimiento_tarjeta_credito = '" & v_fec_movimiento_tarjeta_credito & "' "
        query &= "WHERE (id_movimiento_tarjeta_credito = " & idMovimientoTarjetaCredito & ")"

        Dim resultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Marks the movement as deposited and stores only the day part of fecha_depositado; CDate
    ''' throws on text it cannot parse, before any connection is opened.
    ''' </summary>
    Public Function actualizarEstado_MovimientoTarjetaCredito_a_DEPOSITADO(ByVal idMovimientoTarjetaCredito As Long, ByVal fecha_depositado As String) As Boolean

        v_fec_dep_movimiento_tarjeta_credito = Format(CDate(fecha_depositado), "yyyy-MM-dd")

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE movimientos_tarjeta_credito "
        query &= "SET estado_movimiento_tarjeta_credito = 'Depositado', "
        query &= "fec_dep_movimiento_tarjeta_credito = '" & v_fec_dep_movimiento_tarjeta_credito & "' "
        query &= "WHERE (id_movimiento_tarjeta_credito = " & idMovimientoTarjetaCredito & ")"

        Dim resultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Returns a movement to 'Listo' and sets its deposit date to NULL, reversing
    ''' actualizarEstado_MovimientoTarjetaCredito_a_DEPOSITADO.
    ''' </summary>
    Public Function actualizarEstado_MovimientoTarjetaCredito_a_LISTO(ByVal idMovimientoTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE movimientos_tarjeta_credito "
        query &= "SET estado_movimiento_tarjeta_credito = 'Listo', "
        query &= "fec_dep_movimiento_tarjeta_credito = null "
        query &= "WHERE (id_movimiento_tarjeta_credito = " & idMovimientoTarjetaCredito & ")"

        Dim resultado As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Changes only the field that guardar writes; unlike the actualizarEstado methods it does not
    ''' touch the database.
    ''' </summary>
    Public Sub setestado_movimiento_tarjeta_credito_a_LISTO()
        v_estado_movimiento_tarjeta_credito = "Listo"
    End Sub

    Public Sub setestado_movimiento_tarjeta_credito_a_ANULADO()
        v_estado_movimiento_tarjeta_credito = "Anulado"
    End Sub

    Public Sub setobs_movimiento_tarjeta_credito(ByVal obs_movimiento_tarjeta_credito As String)
        v_obs_movimiento_tarjeta_credito = obs_movimiento_tarjeta_credito
    End Sub

    Public Sub setnro_movimiento_tarjeta_credito(ByVal nro_movimiento_tarjeta_credito As String)
        v_nro_movimiento_tarjeta_credito = nro_movimiento_tarjeta_credito
    End Sub

    Public Sub setfec_movimiento_tarjeta_credito(ByVal fec_movimiento_tarjeta_credito As String)
        ' The input is parsed by CDate under the current culture and stored as yyyy-MM-dd
        ' HH:mm:ss; a date given without a time ends in 00:00:00.
        v_fec_movimiento_tarjeta_credito = Format(CDate(fec_movimiento_tarjeta_credito), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_tarjeta_credito(ByVal fk_id_tarjeta_credito As String)
        v_fk_id_tarjeta_credito = fk_id_tarjeta_credito
    End Sub

    Public Sub setimp_movimiento_tarjeta_credito(ByVal imp_movimiento_tarjeta_credito As String)
        v_imp_movimiento_tarjeta_credito = imp_movimiento_tarjeta_credito
    End Sub

    ''' <summary>
    ''' Loads one movement plus its card description into the fields. The inner join on
    ''' tarjetas_credito means a movement whose card row is missing matches no row. The fields are
    ''' read after closeConection from the result kept by the connection object, and the deposit
    ''' date is not loaded.
    ''' </summary>
    Public Sub getMovimiento_Tarjeta_Credito(ByVal idMovimiento_Tarjeta_Credito As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT "
        query &= "mtc.id_movimiento_tarjeta_credito, "
        query &= "mtc.nro_movimiento_tarjeta_credito, "
        query &= "mtc.fec_movimiento_tarjeta_credito, "
        query &= "mtc.fk_id_tarjeta_credito, "
        query &= "mtc.obs_movimiento_tarjeta_credito, "
        query &= "mtc.estado_movimiento_tarjeta_credito, "
        query &= "mtc.imp_movimiento_tarjeta_credito, "
        query &= "tc.des_tarjeta_credito "
        query &= "FROM movimientos_tarjeta_credito AS mtc, "
        query &= "tarjetas_credito AS tc "
        query &= "WHERE mtc.fk_id_tarjeta_credito = tc.id_tarjeta_credito "
        query &= "AND mtc.id_movimiento_tarjeta_credito = " & idMovimiento_Tarjeta_Credito & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        ' The id passes through obtenerNumeroNoNulo and the rest through obtenerValorNoNulo before
        ' CStr, so each field ends up as a string like the setters leave it.
        v_id_movimiento_tarjeta_credito = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito")))
        v_nro_movimiento_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_movimiento_tarjeta_credito")))
        v_fec_movimiento_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_movimiento_tarjeta_credito")))
        v_fk_id_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tarjeta_credito")))
        v_obs_movimiento_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_movimiento_tarjeta_credito")))
        v_imp_movimiento_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_movimiento_tarjeta_credito")))
        v_des_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tarjeta_credito")))
        v_estado_movimiento_tarjeta_credito = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_movimiento_tarjeta_credito")))
    End Sub

    ''' <summary>
    ''' Valid only after getMovimiento_Tarjeta_Credito or a positive
    ''' existeMovimiento_Tarjeta_Credito; CLng of an empty field throws.
    ''' </summary>
    Public Function getid_movimiento_tarjeta_credito() As Long
        Return CLng(v_id_movimiento_tarjeta_credito)
    End Function

    Public Function getnro_movimiento_tarjeta_credito() As String
        Return v_nro_movimiento_tarjeta_credito
    End Function

    Public Function getfec_movimiento_tarjeta_credito() As String
        Return v_fec_movimiento_tarjeta_credito
    End Function

    Public Function getfk_id_tarjeta_credito() As Long
        Return CLng(v_fk_id_tarjeta_credito)
    End Function

    Public Function getobs_movimiento_tarjeta_credito() As String
        Return v_obs_movimiento_tarjeta_credito
    End Function

    ''' <summary>
    ''' Converts with CDbl under the current culture, matching how guardar parses the same string.
    ''' </summary>
    Public Function getimp_movimiento_tarjeta_credito() As Double
        Return CDbl(v_imp_movimiento_tarjeta_credito)
    End Function

    Public Function getdes_tarjeta_credito() As String
        Return v_des_tarjeta_credito
    End Function

    ''' <summary>
    ''' Looks for a movement with the same number; nro is embedded as a quoted text literal, so 123
    ''' is compared as '123'. On a hit it sets MensajedeError and caches the found id so
    ''' getid_movimiento_tarjeta_credito returns it.
    ''' </summary>
    Public Function existeMovimiento_Tarjeta_Credito(ByVal nro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtc.id_movimiento_tarjeta_credito "
        query &= "FROM movimientos_tarjeta_credito AS mtc "
        query &= "WHERE (mtc.nro_movimiento_tarjeta_credito = '" & nro & "') "
        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            MensajedeError = "El movimiento de la cuenta bancaria con este número ya ha sido cargado !"
            v_id_movimiento_tarjeta_credito = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito")))
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' True when at least one movement references the given card id.
    ''' </summary>
    Public Function existeMovimiento_en_Tarjeta_Credito(ByVal idTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtc.id_movimiento_tarjeta_credito "
        query &= "FROM movimientos_tarjeta_credito AS mtc "
        query &= "WHERE (mtc.fk_id_tarjeta_credito = " & idTarjetaCredito & ") "
        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else
            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

    ''' <summary>
    ''' Deletes the row by id whatever its state and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarMovimiento_Tarjeta_Credito(ByVal idMovimiento_Tarjeta_Credito As Long) As Boolean

        Dim resultado As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query &= "FROM movimientos_tarjeta_credito "
        query &= "WHERE (id_movimiento_tarjeta_credito = " & idMovimiento_Tarjeta_Credito & ") "
        resultado = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return resultado

    End Function


    ''' <summary>
    ''' True only when the row exists and its state is 'Anulado'; an unknown id also gives False.
    ''' </summary>
    Public Function esMovimiento_en_Tarjeta_Credito_Anulado(ByVal idMovTarjetaCredito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtc.id_movimiento_tarjeta_credito "
        query &= "FROM movimientos_tarjeta_credito AS mtc "
        query &= "WHERE (mtc.id_movimiento_tarjeta_credito = " & idMovTarjetaCredito & ") "
        query &= "AND (mtc.estado_movimiento_tarjeta_credito = 'Anulado') "

        conPostgreSQL.consultas(query)

        Dim resultado As Boolean
        If conPostgreSQL.estaVacio() Then
            resultado = False
        Else

            resultado = True
        End If
        conPostgreSQL.closeConection()

        Return resultado

    End Function

End Class
