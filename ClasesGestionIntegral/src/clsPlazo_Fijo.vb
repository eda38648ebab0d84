' Keeps one fixed-term deposit record in string fields and moves it to and from the plazos_fijos
' table. Setters rewrite dates as yyyy-MM-dd text and store ids and amounts as given.
' guardarPlazo_Fijo, actualizarFechaVisado and actualizarPlazoFijo_a_Acreditado build SQL from
' those fields, so the matching setters must run before them. getPlazo_Fijo fills the fields,
' including the bank, account and operator descriptions, and the getters read them back. Each
' database method opens a new conPostgreSQL connection, runs one statement, closes it and returns
' the connection's result.
Imports ClasesConexionGestionIntegral
Public Class clsPlazo_Fijo

    Dim util As New clsUtilidades

    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Every value is held as a string. The Long and Double getters convert it implicitly, so they
    ''' need numeric text, as left by getPlazo_Fijo or a setter.
    ''' </summary>
    Private v_id_plazo_fijo As String
    Private v_fec_venc_plazo_fijo As String
    Private v_obs_plazo_fijo As String
    Private v_fk_id_cuenta_bancaria As String
    Private v_fec_plazo_fijo As String
    Private v_fec_visado_plazo_fijo As String
    Private v_imp_plazo_fijo As String
    Private v_fk_id_operario As String
    Private v_des_operario As String
    Private v_tipo_cuenta_bancaria As String
    Private v_des_banco As String
    Private v_nro_cuenta_bancaria As String
    Private v_imp_intereses As String
    Private v_imp_ret_ganancias As String
    Private v_fec_visado_acreditado_plazo_fijo As String

    ''' <summary>
    ''' Clears the fields that the insert and update methods read. The descriptive fields loaded by
    ''' getPlazo_Fijo (operator description, bank, account number and type) keep their last values.
    ''' </summary>
    Public Sub nuevoPlazo_Fijo()
        v_obs_plazo_fijo = ""
        v_id_plazo_fijo = ""
        v_fec_venc_plazo_fijo = ""
        v_fec_plazo_fijo = ""
        v_fk_id_cuenta_bancaria = ""
        v_imp_plazo_fijo = ""
        v_fk_id_operario = ""
        v_fec_visado_plazo_fijo = ""
        v_imp_intereses = ""
        v_imp_ret_ganancias = ""
        v_fec_visado_acreditado_plazo_fijo = ""
    End Sub

    ''' <summary>
    ''' Inserts a row from the fields; the id and both visado columns are not listed. CLng and CDbl
    ''' throw on empty text, so after nuevoPlazo_Fijo the account, operator and amount setters must
    ''' be called before this.
    ''' </summary>
    Public Function guardarPlazo_Fijo() As Boolean

        query = "INSERT INTO plazos_fijos "
        query &= "(fec_venc_plazo_fijo, "
        query &= "obs_plazo_fijo, "
        query &= "fec_plazo_fijo, "
        query &= "fk_id_cuenta_bancaria, "
        query &= "fk_id_operario, "
        query &= "imp_plazo_fijo) "
        query &= "VALUES ('" & v_fec_venc_plazo_fijo & "', "
        ' Single quotes are doubled so that an observation containing an apostrophe stays one SQL
        ' literal.
        query &= "'" & Replace(v_obs_plazo_fijo, "'", "''") & "', "
        query &= "'" & v_fec_plazo_fijo & "', "
        query &= CLng(v_fk_id_cuenta_bancaria) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        ' CDbl parses with the current culture, but the invariant format always writes a dot. For
        ' example, "1500,5" read under a comma-decimal culture becomes 1500.5 and is written as
        ' 1500.5.
        query &= CDbl(v_imp_plazo_fijo).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        ' The connection is created and closed inside the method, so none stays open between
        ' calls.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        guardarPlazo_Fijo = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Writes the credit visado date, imp_ret_ganancias and imp_intereses for one id.
    ''' setfec_visado_acreditado_plazo_fijo, setimp_ret_ganancias and setimp_intereses must run
    ''' first, because CDbl throws on empty text.
    ''' </summary>
    Public Function actualizarPlazoFijo_a_Acreditado(ByVal idPlazo_Fijo As Long) As Boolean

        query = "UPDATE plazos_fijos "
        query &= "SET fec_visado_acreditado_plazo_fijo = '" & v_fec_visado_acreditado_plazo_fijo & "', "
        query &= "imp_ret_ganancias = " & CDbl(v_imp_ret_ganancias).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "imp_intereses = " & CDbl(v_imp_intereses).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query &= "WHERE (id_plazo_fijo = " & idPlazo_Fijo & ")"

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        actualizarPlazoFijo_a_Acreditado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Writes only fec_visado_plazo_fijo, taken from the field that setfec_visado_plazo_fijo
    ''' formats.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idPlazo_Fijo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE plazos_fijos  "
        query &= "SET fec_visado_plazo_fijo = '" & v_fec_visado_plazo_fijo & "' "
        query &= "WHERE (id_plazo_fijo = " & idPlazo_Fijo & ")"

        actualizarFechaVisado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reverses actualizarFechaVisado by writing SQL NULL, which makes existePlazo_Fijo_NoVisado
    ''' return True again for that id.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idPlazo_Fijo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE plazos_fijos  "
        query &= "SET fec_visado_plazo_fijo = Null "
        query &= "WHERE (id_plazo_fijo = " & idPlazo_Fijo & ")"

        actualizarFechaVisadoANull = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True only when the row exists and its visado date is NULL. An unknown id also gives
    ''' False, as does a row that is already visado.
    ''' </summary>
    Public Function existePlazo_Fijo_NoVisado(ByVal idPlazo_Fijo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_plazo_fijo "
        query &= "FROM plazos_fijos "
        query &= "WHERE (id_plazo_fijo = " & idPlazo_Fijo & ") "
        query &= "AND (fec_visado_plazo_fijo IS NULL) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existePlazo_Fijo_NoVisado = False
        Else
            existePlazo_Fijo_NoVisado = True
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setobs_plazo_fijo(ByVal obs_plazo_fijo As String)
        v_obs_plazo_fijo = obs_plazo_fijo
    End Sub

    Public Sub setfec_venc_plazo_fijo(ByVal fec_venc_plazo_fijo As String)
        ' CDate parses the text with the current culture and Format rewrites it as yyyy-MM-dd, the
        ' form the SQL literals carry. Unparseable text throws here, not when saving; the other
        ' three date setters behave the same way.
        v_fec_venc_plazo_fijo = Format(CDate(fec_venc_plazo_fijo), "yyyy-MM-dd")
    End Sub

    Public Sub setfec_plazo_fijo(ByVal fec_plazo_fijo As String)
        v_fec_plazo_fijo = Format(CDate(fec_plazo_fijo), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_cuenta_bancaria(ByVal fk_id_cuenta_bancaria As String)
        v_fk_id_cuenta_bancaria = fk_id_cuenta_bancaria
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setimp_plazo_fijo(ByVal imp_plazo_fijo As String)
        v_imp_plazo_fijo = imp_plazo_fijo
    End Sub

    Public Sub setfec_visado_plazo_fijo(ByVal fec_visado_plazo_fijo As String)
        v_fec_visado_plazo_fijo = Format(CDate(fec_visado_plazo_fijo), "yyyy-MM-dd")
    End Sub

    Public Sub setimp_intereses(ByVal imp_intereses As String)
        v_imp_intereses = imp_intereses
    End Sub

    Public Sub setfec_visado_acreditado_plazo_fijo(ByVal fec_visado_acreditado_plazo_fijo As String)
        v_fec_visado_acreditado_plazo_fijo = Format(CDate(fec_visado_acreditado_plazo_fijo), "yyyy-MM-dd")
    End Sub

    Public Sub setimp_ret_ganancias(ByVal imp_ret_ganancias As String)
        v_imp_ret_ganancias = imp_ret_ganancias
    End Sub

    ''' <summary>
    ''' Loads one deposit together with its account, bank and operator. The joins are written as
    ''' WHERE conditions, so a deposit whose account, bank or operator row is absent yields no row.
    ''' </summary>
    Public Sub getPlazo_Fijo(ByVal idPlazo_Fijo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "pf.id_plazo_fijo, "
        query &= "pf.fec_venc_plazo_fijo, "
        query &= "pf.obs_plazo_fijo, "
        query &= "pf.fec_plazo_fijo, "
        query &= "pf.fk_id_cuenta_bancaria, "
        query &= "cb.nro_cuenta_bancaria, "
        query &= "cb.tipo_cuenta_bancaria, "
        query &= "b.des_banco, "
        query &= "pf.fk_id_operario, "
        query &= "o.des_operario, "
        query &= "pf.fec_visado_plazo_fijo, "
        query &= "pf.imp_plazo_fijo, "
        query &= "pf.fec_visado_acreditado_plazo_fijo, "
        query &= "pf.imp_ret_ganancias, "
        query &= "pf.imp_intereses "
        query &= "FROM plazos_fijos AS pf, "
        query &= "Operarios AS o, "
        query &= "Cuentas_Bancarias AS cb, "
        query &= "Bancos AS b "
        query &= "WHERE pf.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query &= "AND cb.fk_id_banco = b.id_banco "
        query &= "AND pf.fk_id_operario = o.id_operario "
        query &= "AND pf.id_plazo_fijo = " & idPlazo_Fijo & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The id, imp_ret_ganancias and imp_intereses go through obtenerNumeroNoNulo. Every other
        ' column, imp_plazo_fijo included, goes through obtenerValorNoNulo.
        v_id_plazo_fijo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_plazo_fijo"))
        v_fec_venc_plazo_fijo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_venc_plazo_fijo"))
        v_obs_plazo_fijo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_plazo_fijo"))
        v_fec_plazo_fijo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_plazo_fijo"))
        v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        v_nro_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cuenta_bancaria"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fec_visado_plazo_fijo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_plazo_fijo"))
        v_imp_plazo_fijo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_plazo_fijo"))
        v_tipo_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cuenta_bancaria"))
        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))
        v_fec_visado_acreditado_plazo_fijo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_acreditado_plazo_fijo"))
        v_imp_ret_ganancias = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_ret_ganancias"))
        v_imp_intereses = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_intereses"))

    End Sub

    ''' <summary>
    ''' The String-to-Long conversion is implicit and throws on empty text, as left by
    ''' nuevoPlazo_Fijo. The other Long and Double getters behave the same way.
    ''' </summary>
    Public Function getid_plazo_fijo() As Long
        getid_plazo_fijo = v_id_plazo_fijo
    End Function

    Public Function getfec_venc_plazo_fijo() As String
        getfec_venc_plazo_fijo = v_fec_venc_plazo_fijo
    End Function

    Public Function getobs_plazo_fijo() As String
        getobs_plazo_fijo = v_obs_plazo_fijo
    End Function

    Public Function getfec_plazo_fijo() As String
        getfec_plazo_fijo = v_fec_plazo_fijo
    End Function

    Public Function getfk_id_cuenta_bancaria() As Long
        getfk_id_cuenta_bancaria = v_fk_id_cuenta_bancaria
    End Function

    Public Function getnro_cuenta_bancaria() As String
        getnro_cuenta_bancaria = v_nro_cuenta_bancaria
    End Function

    Public Function getdes_banco() As String
        getdes_banco = v_des_banco
    End Function

    Public Function gettipo_cuenta_bancaria() As String
        gettipo_cuenta_bancaria = v_tipo_cuenta_bancaria
    End Function

    Public Function getimp_plazo_fijo() As Double
        getimp_plazo_fijo = v_imp_plazo_fijo
    End Function

    Public Function getfk_id_operario() As String
        getfk_id_operario = v_fk_id_operario
    End Function

    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function

    Public Function getfec_visado_plazo_fijo() As String
        getfec_visado_plazo_fijo = v_fec_visado_plazo_fijo
    End Function

    Public Function getfec_visado_acreditado_plazo_fijo() As String
        getfec_visado_acreditado_plazo_fijo = v_fec_visado_acreditado_plazo_fijo
    End Function

    Public Function getimp_ret_ganancias() As Double
        getimp_ret_ganancias = v_imp_ret_ganancias
    End Function

    Public Function getimp_intereses() As Double
        getimp_intereses = v_imp_intereses
    End Function

    Public Function existePlazo_Fijo(ByVal nro As String, ByVal idCuentaBancaria As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        conPostgreSQL.closeConection()

    End Function

    Public Function existePlazo_Fijo_Actualizar(ByVal nro As String, ByVal idPlazo_Fijo As Long, ByVal idCuentaBancaria As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes by id and returns whatever conPostgreSQL.eliminacion reports.
    ''' </summary>
    Public Function eliminarPlazo_Fijo(ByVal idPlazo_Fijo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM plazos_fijos "
        query &= "WHERE (id_plazo_fijo = " & idPlazo_Fijo & ") "

        eliminarPlazo_Fijo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

End Class
