' Maintains rows of tarjetas_creditos_propias, each a card with a description, an account-plan
' foreign key, an active flag, notes and an expiry timestamp. Values are staged as text through
' the set methods. guardarTarjeta_Credito_Propia inserts them as a new row, and
' actualizarTarjeta_Credito_Propia overwrites an existing row by id. getTarjeta_Credito_Propia
' loads one card joined to Planes_de_Cuentas, so the account code and description can be read as
' well. Of the two duplicate checks, one compares against every card and the other ignores the
' card being updated. Each database method replaces conPostgreSQL, declared outside this class,
' with a new connection and closes it before returning.
Imports System.Math
Imports ClasesConexionGestionIntegral


Public Class clsTarjeta_Credito_Propia
    Dim util As New clsUtilidades
    Private MensajedeError As String
    Dim query As String

    ''' <summary>
    ''' The id is loaded through obtenerNumeroNoNulo but stored as text, and
    ''' getid_tarjeta_credito_propia converts it back with CLng.
    ''' </summary>
    Dim v_id_tarjeta_credito_propia As String
    Dim v_des_tarjeta_credito_propia As String

    Dim v_fec_venc_tarjeta_credito_propia As String
    Dim v_obs_tarjeta_credito_propia As String
    Dim v_es_activa As String
    Dim v_fk_id_plan_de_cuenta As String
    ''' <summary>
    ''' The plan code and description are filled only by getTarjeta_Credito_Propia and are never
    ''' written to the database.
    ''' </summary>
    Dim v_cod_plan_de_cuenta As String
    Dim v_des_plan_de_cuenta As String

    ''' <summary>
    ''' Clears the writable fields and the id. v_cod_plan_de_cuenta and v_des_plan_de_cuenta are not
    ''' reset, so they keep the values from the last loaded card.
    ''' </summary>
    Public Sub nuevaTarjeta_Credito_Propia()
        v_id_tarjeta_credito_propia = ""
        v_des_tarjeta_credito_propia = ""
        v_obs_tarjeta_credito_propia = ""
        v_fec_venc_tarjeta_credito_propia = ""
        v_fk_id_plan_de_cuenta = ""
        v_es_activa = ""
    End Sub

    ''' <summary>
    ''' Inserts the staged card and returns conPostgreSQL.insercion's result. Before calling,
    ''' fk_id_plan_de_cuenta must be numeric text and es_activa must be text that CBool accepts,
    ''' such as True, False or a number.
    ''' </summary>
    Public Function guardarTarjeta_Credito_Propia() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO tarjetas_creditos_propias "
        query = query & "(des_tarjeta_credito_propia, "
        query = query & "fk_id_plan_de_cuenta, "
        query = query & "es_activa, "
        query = query & "obs_tarjeta_credito_propia, "
        query = query & "fec_venc_tarjeta_credito_propia) "

        query = query & "VALUES ('" & Replace(v_des_tarjeta_credito_propia, "'", "''") & "', "
        query = query & CLng(v_fk_id_plan_de_cuenta) & ", "
        ' CBool followed by concatenation writes the word True or False, which PostgreSQL accepts
        ' as a boolean literal. For example, "1" becomes True and "0" becomes False.
        query = query & CBool(v_es_activa) & ", "
        query = query & "'" & Replace(v_obs_tarjeta_credito_propia, "'", "''") & "', "
        ' The expiry is written exactly as the setter formatted it. If it was not set after
        ' nuevaTarjeta_Credito_Propia, an empty quoted string is sent.
        query = query & "'" & v_fec_venc_tarjeta_credito_propia & "') "

        Dim rtdo As Boolean
        rtdo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return rtdo
    End Function


    ''' <summary>
    ''' Overwrites all five editable columns of the row with this id from the staged fields, so
    ''' every field must be set first, not just the changed ones. Returns
    ''' conPostgreSQL.actualizacion's result.
    ''' </summary>
    Public Function actualizarTarjeta_Credito_Propia(idTarjeta_Credito_Propia As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE tarjetas_creditos_propias "
        query = query & "SET des_tarjeta_credito_propia = '" & Replace(v_des_tarjeta_credito_propia, "'", "''") & "', "
        query = query & "obs_tarjeta_credito_propia = '" & Replace(v_obs_tarjeta_credito_propia, "'", "''") & "', "
        query = query & "fec_venc_tarjeta_credito_propia = '" & v_fec_venc_tarjeta_credito_propia & "', "
        query = query & "es_activa = " & CBool(v_es_activa) & ", "
        query = query & "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & " "
        query = query & "WHERE (id_tarjeta_credito_propia = " & idTarjeta_Credito_Propia & ")"

        Dim rtdo As Boolean
        rtdo = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return rtdo
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Public Sub setes_activa(es_activa As String)
        v_es_activa = es_activa
    End Sub
    Public Sub setobs_tarjeta_credito_propia(obs_tarjeta_credito_propia As String)
        v_obs_tarjeta_credito_propia = obs_tarjeta_credito_propia
    End Sub
    Public Sub setdes_tarjeta_credito_propia(des_tarjeta_credito_propia As String)
        v_des_tarjeta_credito_propia = des_tarjeta_credito_propia
    End Sub
    Public Sub setfec_venc_tarjeta_credito_propia(fec_venc_tarjeta_credito_propia As String)
        ' Normalizes any text that CDate can parse into yyyy-MM-dd HH:mm:ss. Unparseable text
        ' throws at this point.
        v_fec_venc_tarjeta_credito_propia = Format(CDate(fec_venc_tarjeta_credito_propia), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_plan_de_cuenta(fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    ''' <summary>
    ''' The join is written in the WHERE clause, so a card whose fk_id_plan_de_cuenta has no
    ''' matching row in Planes_de_Cuentas is not returned at all.
    ''' </summary>
    Public Sub getTarjeta_Credito_Propia(id_Tarjeta_Credito_Propia As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "tcp.id_tarjeta_credito_propia, "
        query = query & "tcp.des_tarjeta_credito_propia, "
        query = query & "tcp.fk_id_plan_de_cuenta, "
        query = query & "pc.des_plan_de_cuenta, "
        query = query & "pc.cod_plan_de_cuenta, "
        query = query & "tcp.es_activa, "
        query = query & "tcp.obs_tarjeta_credito_propia, "
        query = query & "tcp.fec_venc_tarjeta_credito_propia "
        query = query & "FROM tarjetas_creditos_propias AS tcp, "
        query = query & "Planes_de_Cuentas AS pc "
        query = query & "WHERE tcp.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query = query & "AND tcp.id_tarjeta_credito_propia = " & id_Tarjeta_Credito_Propia & " "

        conPostgreSQL.consultas(query)
        ' The connection is closed before any field is read. The getCampo calls below then read
        ' their values from conPostgreSQL.
        conPostgreSQL.closeConection()

        v_id_tarjeta_credito_propia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tarjeta_credito_propia"))
        v_des_tarjeta_credito_propia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tarjeta_credito_propia"))
        v_obs_tarjeta_credito_propia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_tarjeta_credito_propia"))
        ' The text read from the database is passed through the setter's formatting when present.
        v_fec_venc_tarjeta_credito_propia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_venc_tarjeta_credito_propia"))
        ' The empty check is needed because CDate of empty text throws. When a value is present,
        ' reformatting gives the same text shape that the setter produces.
        If v_fec_venc_tarjeta_credito_propia <> "" Then setfec_venc_tarjeta_credito_propia(v_fec_venc_tarjeta_credito_propia)
        v_es_activa = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activa"))
        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))
    End Sub

    ''' <summary>
    ''' CLng throws on empty text, so call this only after a card has been loaded or the id has been
    ''' filled.
    ''' </summary>
    Public Function getid_tarjeta_credito_propia() As Long
        Return CLng(v_id_tarjeta_credito_propia)
    End Function
    Public Function getfec_venc_tarjeta_credito_propia() As String
        Return v_fec_venc_tarjeta_credito_propia
    End Function
    Public Function getdes_tarjeta_credito_propia() As String
        Return v_des_tarjeta_credito_propia
    End Function
    Public Function getobs_tarjeta_credito_propia() As String
        Return v_obs_tarjeta_credito_propia
    End Function
    Public Function getcod_plan_de_cuenta() As String
        Return v_cod_plan_de_cuenta
    End Function
    Public Function getdes_plan_de_cuenta() As String
        Return v_des_plan_de_cuenta
    End Function
    Public Function getfk_id_plan_de_cuenta() As String
        Return v_fk_id_plan_de_cuenta
    End Function
    Public Function getes_activa() As String
        Return v_es_activa
    End Function


    ''' <summary>
    ''' Returns true when any card already has this description. Unlike the currency class, it sets
    ''' no MensajedeError, so the caller must build its own message.
    ''' </summary>
    Public Function esTarjeta_Credito_PropiaRepetida(strDes As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM tarjetas_creditos_propias AS tcp "
        query = query & "WHERE (tcp.des_tarjeta_credito_propia = '" & Replace(strDes, "'", "''") & "') "


        conPostgreSQL.consultas(query)
        Dim bol As Boolean
        If conPostgreSQL.estaVacio Then
            bol = False
        Else
            bol = True
        End If

        conPostgreSQL.closeConection()
        Return bol
    End Function

    ''' <summary>
    ''' Like the previous check, but skips the card with the given id. For example, card 7 keeping
    ''' its own name X gives false, and gives true only if some other card is also named X.
    ''' </summary>
    Public Function esTarjeta_Credito_PropiaRepetidaActualizar(strDes As String, idTarjetaCreditoPropia As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM tarjetas_creditos_propias AS tcp "
        query = query & "WHERE (tcp.des_tarjeta_credito_propia = '" & Replace(strDes, "'", "''") & "') "
        query = query & "AND (tcp.id_tarjeta_credito_propia <> " & idTarjetaCreditoPropia & ") "

        conPostgreSQL.consultas(query)
        Dim bol As Boolean
        If conPostgreSQL.estaVacio Then
            bol = False
        Else
            bol = True
        End If

        conPostgreSQL.closeConection()
        Return bol
    End Function


    ''' <summary>
    ''' Deletes the card with this id and returns conPostgreSQL.eliminacion's result.
    ''' </summary>
    Public Function eliminarTarjeta_Credito_Propia(id_tarjeta_credito_propia As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM tarjetas_creditos_propias "
        query = query & "WHERE (id_tarjeta_credito_propia = " & id_tarjeta_credito_propia & ") "
        Dim rtdo As Boolean
        rtdo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return rtdo
    End Function

End Class
