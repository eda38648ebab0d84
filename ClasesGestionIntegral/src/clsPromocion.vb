' Reads and writes rows of promociones, each holding a start date, an end date, a description, an
' observation and an operator id. Callers fill the private string fields through the set methods,
' which reduce both dates to yyyy-MM-dd. They then call guardarPromocion or actualizarPromocion,
' which turn the fields into SQL literals. getPromocion reloads the fields and adds the operator's
' description from a join with operarios. Each database method opens a new clsConectarPostgreSQL
' in the shared conPostgreSQL variable before building its statement and closes it at the end.
Imports ClasesConexionGestionIntegral

Public Class clsPromocion

#Region "Atributos"

    Private util As clsUtilidades

    ''' <summary>
    ''' getMensajedeError reads it and limpiarMensajedeError empties it; nothing else in this class
    ''' assigns it.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    Private v_id_promocion As String
    Private v_ini_promocion As String
    Private v_fin_promocion As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_des_promocion As String
    Private v_obs_promocion As String

#End Region

#Region "Constructores"

    Sub New()

        util = New clsUtilidades

    End Sub

#End Region

#Region "Metodos Sobrecargados"
    'Metodos Sobrecargados
    Public Sub nuevoPromocion()

        ' Resets the fields that are written to the table, but not v_des_operario, which only
        ' getPromocion sets.
        v_des_promocion = ""
        v_id_promocion = ""
        v_ini_promocion = ""
        v_fin_promocion = ""
        v_fk_id_operario = ""
        v_obs_promocion = ""

    End Sub

#End Region

#Region "Metodos Generales"

    Public Function guardarPromocion() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO promociones "

        query &= "(ini_promocion, "
        query &= "fin_promocion, "
        query &= "des_promocion, "
        query &= "fk_id_operario, "
        query &= "obs_promocion) "

        ' The dates go in quoted without escaping because the setters have already reduced them to
        ' yyyy-MM-dd. Description and observation have their single quotes doubled.
        query &= "VALUES ('" & v_ini_promocion & "', "
        query &= "'" & v_fin_promocion & "', "
        query &= "'" & Replace(v_des_promocion, "'", "''") & "', "
        ' fk_id_operario stays text until here, and CLng turns it into a number, so "7" is written
        ' as 7 and text that is not a number throws.
        query &= CStr(CLng(v_fk_id_operario)) & ", "
        query &= "'" & Replace(v_obs_promocion, "'", "''") & "') "

        guardarPromocion = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Overwrites all five columns of the promotion with the given id from the fields, so the
    ''' fields must hold the complete wanted values.
    ''' </summary>
    Public Function actualizarPromocion(ByVal idPromocion As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE promociones "

        query &= "SET ini_promocion = '" & v_ini_promocion & "', "
        query &= "fin_promocion = '" & v_fin_promocion & "', "
        query &= "des_promocion = '" & Replace(v_des_promocion, "'", "''") & "', "
        query &= "fk_id_operario = " & CStr(CLng(v_fk_id_operario)) & ", "
        query &= "obs_promocion = '" & Replace(v_obs_promocion, "'", "''") & "' "

        query &= "WHERE (id_promocion = " & CStr(idPromocion) & ")"


        actualizarPromocion = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

#End Region

#Region "Setter"

    Public Sub setdes_promocion(ByVal des_promocion As String)

        v_des_promocion = des_promocion

    End Sub

    Public Sub setfin_promocion(ByVal fin_promocion As String)

        ' CDate reads the text with the current culture and Format keeps only the date part. A
        ' value with a time of day loses the time, and text that is not a date throws here rather
        ' than in guardarPromocion.
        v_fin_promocion = Format(CDate(fin_promocion), "yyyy-MM-dd")

    End Sub

    Public Sub setini_promocion(ByVal ini_promocion As String)

        v_ini_promocion = Format(CDate(ini_promocion), "yyyy-MM-dd")

    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)

        v_fk_id_operario = fk_id_operario

    End Sub

    Public Sub setobs_promocion(ByVal obs_promocion As String)

        v_obs_promocion = obs_promocion

    End Sub

    ''' <summary>
    ''' Inner join with operarios, so a promotion whose operator row is absent returns nothing.
    ''' </summary>
    Public Sub getPromocion(idPromocion As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "p.id_promocion, "
        query &= "p.ini_promocion, "
        query &= "p.fin_promocion, "
        query &= "p.des_promocion, "
        query &= "p.fk_id_operario, "
        query &= "o.des_operario, "
        query &= "p.obs_promocion "
        query &= "FROM promociones AS p, "
        query &= "operarios AS o "
        query &= "WHERE p.fk_id_operario = o.id_operario "
        query &= "AND p.id_promocion = " & CStr(idPromocion) & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' These values come from CStr of each column and do not pass through the setters, so ini
        ' and fin are not reformatted to yyyy-MM-dd here.
        v_id_promocion = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_promocion")))
        v_ini_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("ini_promocion")))
        v_fin_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fin_promocion")))
        v_des_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_promocion")))
        v_fk_id_operario = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario")))
        v_des_operario = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario")))
        v_obs_promocion = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_promocion")))

    End Sub

    Public Function getid_promocion() As Long

        ' CLng needs numeric text in v_id_promocion, and within this class only getPromocion puts
        ' a number there.
        getid_promocion = CLng(v_id_promocion)

    End Function

    Public Function getfin_promocion() As String

        getfin_promocion = v_fin_promocion

    End Function

    Public Function getdes_promocion() As String

        getdes_promocion = v_des_promocion

    End Function

    Public Function getini_promocion() As String

        getini_promocion = v_ini_promocion

    End Function

    Public Function getfk_id_operario() As Long

        ' Uses the same conversion as getid_promocion, applied to the operator id as set or
        ' loaded.
        getfk_id_operario = CLng(v_fk_id_operario)

    End Function

    Public Function getdes_operario() As String

        getdes_operario = v_des_operario

    End Function

    Public Function getobs_promocion() As String

        getobs_promocion = v_obs_promocion

    End Function

    Public Function eliminarPromocion(idPromocion As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM promociones "

        query &= "WHERE (id_promocion = " & CStr(idPromocion) & ") "

        eliminarPromocion = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True when at least one promotion references the operator; the returned rows are not
    ''' read.
    ''' </summary>
    Public Function existeOperario_en_Promocion(idOper As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM promociones "

        query &= "WHERE (fk_id_operario = " & CStr(idOper) & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeOperario_en_Promocion = False
        Else
            existeOperario_en_Promocion = True
        End If

        conPostgreSQL.closeConection()

    End Function

#End Region

End Class
