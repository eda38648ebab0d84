' Writes, rereads, updates and deletes rows of Movimientos_Caja, which are cash box entries with a
' date, text, amount, operator, currency, amount equivalent in pesos, cash box and es_ctacte flag.
' Callers fill the fields through the setters, then call guardarMovimiento_Caja to insert or
' actualizarMovimiento_Caja to overwrite a given id. getMovimiento_Caja loads a row joined with
' its operator, currency and cash box so that their descriptions can be read back. Values stay as
' text until the SQL is built, when they are converted with CLng, CDbl and CBool and the free text
' gets its quotes doubled.
Imports ClasesConexionGestionIntegral
Imports System.Globalization

Public Class clsMovimiento_Caja

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All values are text, and conversion happens only when a statement is built or a typed getter
    ''' is called. That is where an empty string from nuevoMovimiento_Caja raises
    ''' InvalidCastException.
    ''' </summary>
    Private v_id_movimiento_caja As String
    Private v_fec_movimiento_caja As String
    Private v_des_movimiento_caja As String
    Private v_obs_movimiento_caja As String
    Private v_imp_movimiento_caja As String

    Private v_fk_id_operario As String
    ''' <summary>
    ''' The three description fields are filled only by getMovimiento_Caja, and nuevoMovimiento_Caja
    ''' does not clear them.
    ''' </summary>
    Private v_des_operario As String

    Private v_imp_equivalente_peso As String
    Private v_fk_id_moneda As String
    Private v_des_moneda As String

    Private v_fk_id_caja As String
    Private v_des_caja As String

    ''' <summary>
    ''' Passed to CBool when saving, so it must hold text CBool accepts, such as "True" or "False".
    ''' </summary>
    Private v_es_ctacte As String

    Public Sub nuevoMovimiento_Caja()
        v_id_movimiento_caja = ""
        v_fec_movimiento_caja = ""
        v_imp_movimiento_caja = ""
        v_des_movimiento_caja = ""
        v_fk_id_operario = ""
        v_obs_movimiento_caja = ""
        v_imp_equivalente_peso = ""
        v_fk_id_moneda = ""
        v_fk_id_caja = ""
        v_es_ctacte = ""
    End Sub

    ''' <summary>
    ''' The whole statement is built before openConection. A bad amount, id or flag therefore throws
    ''' during the conversions, before any connection is opened.
    ''' </summary>
    Public Function guardarMovimiento_Caja() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO Movimientos_Caja "
        query += "(fec_movimiento_caja, "
        query += "des_movimiento_caja, "
        query += "imp_movimiento_caja, "
        query += "obs_movimiento_caja, "
        query += "es_ctacte, "
        query += "fk_id_operario, "
        query += "fk_id_caja, "
        query += "imp_equivalente_peso, "
        query += "fk_id_moneda) "
        query += "VALUES ('" & v_fec_movimiento_caja & "', "
        ' Doubling single quotes keeps the text inside its SQL literal: it's becomes 'it''s'.
        query += "'" & Replace(v_des_movimiento_caja, "'", "''") & "', "
        ' The Double is turned back into text with the invariant culture, so the decimal separator
        ' is always a point whatever the current culture.
        query += CDbl(v_imp_movimiento_caja).ToString(CultureInfo.InvariantCulture) & ", "
        query += "'" & Replace(v_obs_movimiento_caja, "'", "''") & "', "
        ' CBool yields a Boolean, which & turns into True or False, and PostgreSQL reads those
        ' words as boolean literals.
        query += CBool(v_es_ctacte) & ", "
        query += CLng(v_fk_id_operario) & ", "
        query += CLng(v_fk_id_caja) & ", "
        ' CDbl parses with the current culture and ToString writes with the invariant one. Under a
        ' culture with a decimal comma, "1234,5" becomes 1234.5 and goes into the SQL as 1234.5.
        query += CDbl(v_imp_equivalente_peso).ToString(CultureInfo.InvariantCulture) & ", "
        query += CLng(v_fk_id_moneda) & ") "

        conPostgreSQL.openConection("")
        guardarMovimiento_Caja = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Rewrites every stored column from the current fields, so fields left unset or reset by
    ''' nuevoMovimiento_Caja make the conversions fail. The row is chosen by the parameter, not by
    ''' v_id_movimiento_caja.
    ''' </summary>
    Public Function actualizarMovimiento_Caja(idMovimiento_Caja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "UPDATE Movimientos_Caja "
        query += "SET fec_movimiento_caja = '" & v_fec_movimiento_caja & "', "
        query += "des_movimiento_caja = '" & Replace(v_des_movimiento_caja, "'", "''") & "', "
        query += "imp_movimiento_caja = " & CDbl(v_imp_movimiento_caja).ToString(CultureInfo.InvariantCulture) & ", "
        query += "obs_movimiento_caja = '" & Replace(v_obs_movimiento_caja, "'", "''") & "', "
        query += "es_ctacte = " & CBool(v_es_ctacte) & ", "

        query += "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query += "imp_equivalente_peso = " & CDbl(v_imp_equivalente_peso).ToString(CultureInfo.InvariantCulture) & ", "
        query += "fk_id_moneda = " & CLng(v_fk_id_moneda) & ", "

        query += "fk_id_caja = " & CLng(v_fk_id_caja) & " "
        query += "WHERE (id_movimiento_caja = " & idMovimiento_Caja & ")"

        conPostgreSQL.openConection("")
        actualizarMovimiento_Caja = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    Public Sub setimp_movimiento_caja(ByVal imp_movimiento_caja As String)
        v_imp_movimiento_caja = imp_movimiento_caja
    End Sub

    Public Sub setdes_movimiento_caja(ByVal des_movimiento_caja As String)
        v_des_movimiento_caja = des_movimiento_caja
    End Sub

    Public Sub setobs_movimiento_caja(ByVal obs_movimiento_caja As String)
        v_obs_movimiento_caja = obs_movimiento_caja
    End Sub

    ''' <summary>
    ''' CDate parses the input by the current culture, and Format then rewrites it as year-month-day
    ''' with a 24-hour time. That is the text later quoted into the SQL, and an unparseable input
    ''' throws here.
    ''' </summary>
    Public Sub setfec_movimiento_caja(ByVal fec_movimiento_caja As String)
        v_fec_movimiento_caja = Format(CDate(fec_movimiento_caja), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub

    Public Sub setimp_equivalente_peso(ByVal imp_equivalente_peso As String)
        v_imp_equivalente_peso = imp_equivalente_peso
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub

    ''' <summary>
    ''' The WHERE clause is an inner join, so a movement whose operator, currency or cash box has no
    ''' matching row is not returned. Nothing checks for an empty result before the fields are
    ''' filled.
    ''' </summary>
    Public Sub getMovimiento_Caja(idMovimiento_Caja As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query += "mc.id_movimiento_caja, "
        query += "mc.fec_movimiento_caja, "
        query += "mc.des_movimiento_caja, "
        query += "mc.imp_movimiento_caja, "
        query += "mc.obs_movimiento_caja, "
        query += "mc.fk_id_operario, "
        query += "mc.es_ctacte, "
        query += "o.des_operario, "
        query += "mc.fk_id_caja, "
        query += "mc.imp_equivalente_peso, "
        query += "mc.fk_id_moneda, "
        query += "m.des_moneda, "
        query += "c.des_caja "
        query += "FROM movimientos_caja AS mc, "
        query += "operarios AS o, "

        query += "cajas AS c, "
        query += "Monedas As m "

        query += "WHERE mc.fk_id_operario = o.id_operario "
        query += "AND mc.fk_id_moneda = m.id_moneda "
        query += "AND mc.fk_id_caja = c.id_caja "
        query += "AND mc.id_movimiento_caja = " & idMovimiento_Caja & " "
        conPostgreSQL.consultas(query)

        ' The fields are read after closing, from the same connection object that ran the query.
        conPostgreSQL.closeConection()

        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))

        v_id_movimiento_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_caja"))
        ' This date is stored as it comes back, without setfec_movimiento_caja's formatting, so an
        ' update after this load sends that text unchanged.
        v_fec_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_movimiento_caja"))
        v_imp_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_movimiento_caja"))
        v_des_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_caja"))
        v_obs_movimiento_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_movimiento_caja"))

        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        v_imp_equivalente_peso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_equivalente_peso"))
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))

        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja"))

    End Sub

    ''' <summary>
    ''' Returns the stored text without conversion, unlike CBool in the save methods.
    ''' </summary>
    Public Function getes_ctacte() As String
        getes_ctacte = v_es_ctacte
    End Function

    Public Function getid_movimiento_caja() As Long
        getid_movimiento_caja = CLng(v_id_movimiento_caja)
    End Function

    Public Function getdes_movimiento_caja() As String
        getdes_movimiento_caja = v_des_movimiento_caja
    End Function

    Public Function getimp_movimiento_caja() As Double
        getimp_movimiento_caja = CDbl(v_imp_movimiento_caja)
    End Function

    Public Function getfec_movimiento_caja() As String
        getfec_movimiento_caja = v_fec_movimiento_caja
    End Function

    Public Function getobs_movimiento_caja() As String
        getobs_movimiento_caja = v_obs_movimiento_caja
    End Function

    Public Function getfk_id_operario() As Long
        getfk_id_operario = CLng(v_fk_id_operario)
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    ''' <summary>
    ''' This getter and the next few return their stored text unconverted, while the id, operator
    ''' and amount getters convert with CLng or CDbl.
    ''' </summary>
    Public Function getfk_id_moneda() As String
        getfk_id_moneda = v_fk_id_moneda
    End Function

    Public Function getimp_equivalente_peso() As String
        getimp_equivalente_peso = v_imp_equivalente_peso
    End Function

    Public Function getdes_moneda() As String
        getdes_moneda = v_des_moneda
    End Function

    Public Function getfk_id_caja() As String
        getfk_id_caja = v_fk_id_caja
    End Function

    Public Function getdes_caja() As String
        getdes_caja = v_des_caja
    End Function

    ''' <summary>
    ''' Deletes the single movement with this id and returns the result of eliminacion.
    ''' </summary>
    Public Function eliminarMovimiento_Caja(idMovimiento_Caja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Movimientos_Caja "
        query += "WHERE (id_movimiento_caja = " & idMovimiento_Caja & ") "

        eliminarMovimiento_Caja = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

End Class
