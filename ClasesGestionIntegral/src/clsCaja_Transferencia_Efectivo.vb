' Holds one cash transfer between two boxes as text fields and writes it to the
' cajas_transferencias_efectivo table with hand-built SQL strings. Callers fill the fields through
' the set methods (or blank them with nuevoCajaTransferenciaEfectivo), then call guardar to insert
' or actualizar to rewrite a given id. getCajaTransferenciaEfectivo loads a row, with operator,
' currency and box descriptions, back into the same fields for the get methods. Each database
' method opens its own connection, runs one statement and closes it. Text becomes numbers,
' booleans or dates only when SQL is built or a typed getter is called.
Option Explicit On

Public Class clsCaja_Transferencia_Efectivo

    ''' <summary>
    ''' Used only by getCajaTransferenciaEfectivo, which reads every column through
    ''' obtenerNumeroNoNulo or obtenerValorNoNulo.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Within this class, only limpiarMensajedeError assigns this, setting it to an empty string.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Each database method rebuilds this from scratch, so it holds the last SQL statement sent.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' All values are stored as text: the setters keep them as given, except the date, and
    ''' conversion to Long, Double or Boolean happens when SQL is built or a typed getter runs.
    ''' </summary>
    Private v_id_caja_transferencia_efectivo As String
    Private v_fec_caja_transferencia_efectivo As String
    Private v_obs_caja_transferencia_efectivo As String
    Private v_imp_caja_transferencia_efectivo As String
    Private v_fk_id_operario As String
    ''' <summary>
    ''' The des_ fields are filled only by getCajaTransferenciaEfectivo and are never written to the
    ''' table.
    ''' </summary>
    Private v_des_operario As String

    Private v_imp_equivalente_peso As String
    Private v_fk_id_moneda As String
    Private v_des_moneda As String

    Private v_fk_id_caja_origen As String
    Private v_des_caja_origen As String
    Private v_fk_id_caja_destino As String
    Private v_des_caja_destino As String

    Private v_es_ctacte As String

    ''' <summary>
    ''' Blanks only the fields that guardar and actualizar write, while the description fields keep
    ''' any earlier loaded values. Calling guardar right after this, without setting every numeric
    ''' field, makes CDbl or CLng throw on the empty text.
    ''' </summary>
    Public Sub nuevoCajaTransferenciaEfectivo()
        Me.v_id_caja_transferencia_efectivo = ""
        Me.v_fec_caja_transferencia_efectivo = ""

        Me.v_imp_caja_transferencia_efectivo = ""
        Me.v_fk_id_operario = ""
        Me.v_obs_caja_transferencia_efectivo = ""

        Me.v_imp_equivalente_peso = ""
        Me.v_fk_id_moneda = ""

        Me.v_fk_id_caja_destino = ""
        Me.v_fk_id_caja_origen = ""

        Me.v_es_ctacte = ""
    End Sub

    ''' <summary>
    ''' Precondition: amount, equivalent, operator, boxes, currency and es_ctacte all hold
    ''' convertible text. The conversions run before the connection is opened, so bad input raises
    ''' instead of inserting.
    ''' </summary>
    Public Function guardarCajaTransferenciaEfectivo() As Boolean
        query = "INSERT INTO cajas_transferencias_efectivo "

        query &= "(fec_caja_transferencia_efectivo, "
        query &= "imp_caja_transferencia_efectivo, "
        query &= "obs_caja_transferencia_efectivo, "

        query &= "es_ctacte, "
        query &= "fk_id_operario, "
        query &= "fk_id_caja_destino, "
        query &= "fk_id_caja_origen, "

        query &= "imp_equivalente_peso, "
        query &= "fk_id_moneda) "

        ' The date goes in as quoted text already laid out as yyyy-MM-dd HH:mm:ss by setfec, so
        ' the database always receives the same layout whatever the client culture.
        query &= "VALUES ('" & Me.v_fec_caja_transferencia_efectivo & "', "
        ' CDbl parses with the current culture, and ToString(InvariantCulture) writes a dot
        ' decimal. Under a comma-decimal culture, text "12,5" becomes 12.5 in the SQL instead of a
        ' comma that would split the VALUES list.
        query &= CDbl(Me.v_imp_caja_transferencia_efectivo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Doubling single quotes keeps an apostrophe in the observation inside the string literal,
        ' so "it's" is sent as 'it''s'.
        query &= "'" & Replace(Me.v_obs_caja_transferencia_efectivo, "'", "''") & "', "

        ' CBool accepts True/False text or numeric text ("0" is False, other numbers True). The
        ' Boolean concatenates as True or False, which PostgreSQL reads as a boolean literal.
        query &= CBool(Me.v_es_ctacte) & ", "
        query &= CLng(Me.v_fk_id_operario) & ", "
        query &= CLng(Me.v_fk_id_caja_destino) & ", "
        query &= CLng(Me.v_fk_id_caja_origen) & ", "

        query &= CDbl(Me.v_imp_equivalente_peso).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(Me.v_fk_id_moneda) & ") "

        ' A new connection is made for each call. The result of insercion is kept so the
        ' connection can be closed before returning, and no id of the new row is read back.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim ok As Boolean = conPostgreSQL.insercion(Me.query)
        conPostgreSQL.closeConection()
        Return ok
    End Function

    ''' <summary>
    ''' Builds the same converted values as guardar, so the same preconditions apply. It targets the
    ''' id passed in, not the id held from a previous load.
    ''' </summary>
    Public Function actualizarCajaTransferenciaEfectivo(ByVal idcaja_transferencia_efectivo As Long) As Boolean
        query = "UPDATE cajas_transferencias_efectivo "

        query &= "SET fec_caja_transferencia_efectivo = '" & Me.v_fec_caja_transferencia_efectivo & "', "
        query &= "imp_caja_transferencia_efectivo = " & CDbl(Me.v_imp_caja_transferencia_efectivo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "obs_caja_transferencia_efectivo = '" & Replace(Me.v_obs_caja_transferencia_efectivo, "'", "''") & "', "

        query &= "es_ctacte = " & CBool(Me.v_es_ctacte) & ", "
        query &= "fk_id_operario = " & CLng(Me.v_fk_id_operario) & ", "
        query &= "fk_id_caja_destino = " & CLng(Me.v_fk_id_caja_destino) & ", "
        query &= "fk_id_caja_origen = " & CLng(Me.v_fk_id_caja_origen) & ", "

        query &= "imp_equivalente_peso = " & CDbl(Me.v_imp_equivalente_peso).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_moneda = " & CLng(Me.v_fk_id_moneda) & " "

        ' The id is a Long, so only a number can appear in the WHERE clause.
        query &= "WHERE (id_caja_transferencia_efectivo = " & idcaja_transferencia_efectivo & ")"

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim ok As Boolean = conPostgreSQL.actualizacion(Me.query)
        conPostgreSQL.closeConection()
        Return ok
    End Function

    Public Function getMensajedeError() As String
        Return Me.MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub

    Public Sub setimp_caja_transferencia_efectivo(ByVal imp_caja_transferencia_efectivo As String)
        Me.v_imp_caja_transferencia_efectivo = imp_caja_transferencia_efectivo
    End Sub

    Public Sub setobs_caja_transferencia_efectivo(ByVal obs_caja_transferencia_efectivo As String)
        Me.v_obs_caja_transferencia_efectivo = obs_caja_transferencia_efectivo
    End Sub

    ''' <summary>
    ''' CDate parses with the current culture and throws on unparseable text, so a bad date fails
    ''' here rather than at save time. Seconds are kept in the stored layout.
    ''' </summary>
    Public Sub setfec_caja_transferencia_efectivo(ByVal fec_caja_transferencia_efectivo As String)
        Me.v_fec_caja_transferencia_efectivo = Format(CDate(fec_caja_transferencia_efectivo), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        Me.v_fk_id_moneda = fk_id_moneda
    End Sub

    Public Sub setimp_equivalente_peso(ByVal imp_equivalente_peso As String)
        Me.v_imp_equivalente_peso = imp_equivalente_peso
    End Sub

    Public Sub setfk_id_caja_origen(ByVal fk_id_caja_origen As String)
        Me.v_fk_id_caja_origen = fk_id_caja_origen
    End Sub

    Public Sub setfk_id_caja_destino(ByVal fk_id_caja_destino As String)
        Me.v_fk_id_caja_destino = fk_id_caja_destino
    End Sub

    Public Sub setes_ctacte(ByVal es_ctacte As String)
        Me.v_es_ctacte = es_ctacte
    End Sub

    ''' <summary>
    ''' Opens the connection before building the query. The implicit joins with operarios and
    ''' monedas mean a transfer whose operator or currency row is missing returns no row. The box
    ''' descriptions come from subqueries, so a missing box leaves only its description null.
    ''' </summary>
    Public Sub getCajaTransferenciaEfectivo(ByVal idcaja_transferencia_efectivo As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cte.id_caja_transferencia_efectivo, "
        query &= "cte.fec_caja_transferencia_efectivo, "
        query &= "cte.imp_caja_transferencia_efectivo, "
        query &= "cte.obs_caja_transferencia_efectivo, "
        query &= "cte.fk_id_operario, "
        query &= "o.des_operario, "

        query &= "cte.fk_id_caja_origen, "
        query &= "cte.fk_id_caja_destino, "
        query &= "cte.imp_equivalente_peso, "
        query &= "cte.fk_id_moneda, "
        query &= "m.des_moneda, cte.es_ctacte, "

        query &= "(SELECT c.des_caja FROM cajas AS c WHERE cte.fk_id_caja_destino = c.id_caja) AS des_caja_destino, "
        query &= "(SELECT c.des_caja FROM cajas AS c WHERE cte.fk_id_caja_origen = c.id_caja) AS des_caja_origen "

        query &= "FROM cajas_transferencias_efectivo AS cte, "
        query &= "operarios AS o, "
        query &= "monedas As m "

        query &= "WHERE cte.fk_id_operario = o.id_operario "
        query &= "AND cte.fk_id_moneda = m.id_moneda "
        query &= "AND cte.id_caja_transferencia_efectivo = " & idcaja_transferencia_efectivo & " "

        ' The connection is closed before the fields are read, so every getCampo below reads
        ' results already held by conPostgreSQL.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The id alone goes through obtenerNumeroNoNulo, while every other column uses
        ' obtenerValorNoNulo.
        Me.v_id_caja_transferencia_efectivo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_caja_transferencia_efectivo"))
        Me.v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        Me.v_fec_caja_transferencia_efectivo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_caja_transferencia_efectivo"))
        Me.v_imp_caja_transferencia_efectivo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_caja_transferencia_efectivo"))
        Me.v_obs_caja_transferencia_efectivo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_caja_transferencia_efectivo"))
        Me.v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        Me.v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))

        Me.v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        Me.v_imp_equivalente_peso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_equivalente_peso"))
        Me.v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))

        Me.v_fk_id_caja_destino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja_destino"))
        Me.v_fk_id_caja_origen = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja_origen"))
        Me.v_des_caja_destino = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja_destino"))
        Me.v_des_caja_origen = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja_origen"))
    End Sub

    ''' <summary>
    ''' Returns the loaded text unchanged. Feeding it back through setes_ctacte still requires it to
    ''' pass CBool when saving.
    ''' </summary>
    Public Function getes_ctacte() As String
        Return Me.v_es_ctacte
    End Function

    ''' <summary>
    ''' CLng throws if the field is empty, for example after nuevoCajaTransferenciaEfectivo and
    ''' before any load.
    ''' </summary>
    Public Function getid_caja_transferencia_efectivo() As Long
        Return CLng(Me.v_id_caja_transferencia_efectivo)
    End Function

    ''' <summary>
    ''' CDbl uses the current culture, so the amount text must match it or the call throws.
    ''' </summary>
    Public Function getimp_caja_transferencia_efectivo() As Double
        Return CDbl(Me.v_imp_caja_transferencia_efectivo)
    End Function

    Public Function getfec_caja_transferencia_efectivo() As String
        Return Me.v_fec_caja_transferencia_efectivo
    End Function

    Public Function getobs_caja_transferencia_efectivo() As String
        Return Me.v_obs_caja_transferencia_efectivo
    End Function

    Public Function getfk_id_operario() As Long
        Return CLng(Me.v_fk_id_operario)
    End Function

    Public Function getdes_operario() As String
        Return Me.v_des_operario
    End Function

    ''' <summary>
    ''' Unlike the operator id, the currency, equivalent and box ids are returned as stored text
    ''' without conversion.
    ''' </summary>
    Public Function getfk_id_moneda() As String
        Return Me.v_fk_id_moneda
    End Function

    Public Function getimp_equivalente_peso() As String
        Return Me.v_imp_equivalente_peso
    End Function

    Public Function getdes_moneda() As String
        Return Me.v_des_moneda
    End Function

    Public Function getfk_id_caja_destino() As String
        Return Me.v_fk_id_caja_destino
    End Function

    Public Function getfk_id_caja_origen() As String
        Return Me.v_fk_id_caja_origen
    End Function

    Public Function getdes_caja_origen() As String
        Return Me.v_des_caja_origen
    End Function

    Public Function getdes_caja_destino() As String
        Return Me.v_des_caja_destino
    End Function

    ''' <summary>
    ''' Deletes the single row with this id and returns whatever eliminacion reports after the
    ''' connection is closed.
    ''' </summary>
    Public Function eliminarcaja_transferencia_efectivo(ByVal idcaja_transferencia_efectivo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM cajas_transferencias_efectivo "
        query &= "WHERE (id_caja_transferencia_efectivo = " & idcaja_transferencia_efectivo & ") "

        Dim band As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return band
    End Function

End Class
