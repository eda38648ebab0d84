' Holds one funds movement in string fields and moves it to and from the movimientos_fondos table
' in PostgreSQL. A caller fills the fields through the set methods, or loads them with
' getMovimientoFondo, and then calls guardarMovimientoFondo to insert or actualizarMovimientoFondo
' to update. getMovimientoFondo also loads the operario, caja, tipo and categoria descriptions
' that only the get methods expose. Each database method builds its SQL by concatenation in the
' shared query field, and opens and closes a new clsConectarPostgreSQL held in conPostgreSQL. The
' existe methods report whether rows reference a given tipo or operario, or whether a given
' movement has es_ctacte false. Option Strict Off lets the String fields come back as Long
' implicitly.
Option Strict Off

Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Fondo

    Private util                        As New clsUtilidades
    ''' <summary>
    ''' Only existeTipo_en_MovimientoFondo sets this message, and it stays set until
    ''' limpiarMensajedeError clears it.
    ''' </summary>
    Private MensajedeError              As String
    ''' <summary>
    ''' Each database method rebuilds this from scratch, because its first assignment uses = rather
    ''' than +=, which discards the previous statement.
    ''' </summary>
    Private query                       As String

    ''' <summary>
    ''' These fields hold text whatever the column type is; the text becomes Boolean or Long only
    ''' when SQL is built or when a Long getter returns.
    ''' </summary>
    Private v_id_movimiento_fondo       As String
    Private v_des_movimiento_fondo      As String
    Private v_fec_movimiento_fondo      As String
    Private v_obs_movimiento_fondo      As String
    Private v_es_ingreso                As String
    Private v_es_egreso                 As String
    Private v_es_ctacte                 As String
    Private v_fk_id_operario            As String
    ''' <summary>
    ''' v_des_operario and the other description fields below are filled only by getMovimientoFondo
    ''' and are never written back to the database.
    ''' </summary>
    Private v_des_operario              As String
    Private v_fk_id_movimiento_fondo_tipo As String
    Private v_des_movimiento_fondo_tipo As String
    Private v_des_movimiento_fondo_categoria As String
    Private v_fk_id_caja                As String
    Private v_des_caja                  As String

    ''' <summary>
    ''' Blanks the fields that guardarMovimientoFondo writes, so a reused instance does not carry an
    ''' old record into a new insert; the description fields keep their values. es_ctacte and the
    ''' key fields must be set again before saving, because CBool and CLng throw
    ''' InvalidCastException on an empty string.
    ''' </summary>
    Public Sub nuevoMovimientoFondo()
        v_id_movimiento_fondo       = ""
        v_fec_movimiento_fondo      = ""
        v_obs_movimiento_fondo      = ""
        v_des_movimiento_fondo      = ""
        v_es_ingreso                = ""
        v_es_egreso                 = ""
        v_fk_id_operario            = ""
        v_fk_id_movimiento_fondo_tipo = ""
        v_fk_id_caja                = ""
        v_es_ctacte                 = ""
    End Sub

    Public Function guardarMovimientoFondo() As Boolean
        ' The Try starts after the connection opens, so Finally closes it even when a conversion
        ' or the insert throws.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        Dim ahora As String

        ' The load time comes from the local clock in the same text pattern
        ' setfec_movimiento_fondo produces, and it is written to fec_carga_movimiento_fondo.
        ahora = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

        query  = "INSERT INTO movimientos_fondos "
        query += "(fec_movimiento_fondo, "
        query += "fec_carga_movimiento_fondo, "
        query += "des_movimiento_fondo, "
        query += "es_ingreso, "
        query += "es_egreso, "
        query += "obs_movimiento_fondo, "
        query += "es_ctacte, "
        query += "fk_id_caja, "
        query += "fk_id_operario, "
        query += "fk_id_movimiento_fondo_tipo) "
        query += "VALUES ('" & v_fec_movimiento_fondo      & "', "
        query += "'"         & ahora                       & "', "
        ' Doubling single quotes keeps the text inside its SQL literal; for example, it's becomes
        ' 'it''s'.
        query += "'"         & Replace(v_des_movimiento_fondo, "'", "''") & "', "
        ' es_ingreso and es_egreso go in as quoted text, unlike es_ctacte, so PostgreSQL does
        ' their conversion.
        query += "'"         & Replace(v_es_ingreso, "'", "''")           & "', "
        query += "'"         & Replace(v_es_egreso, "'", "''")            & "', "
        query += "'"         & Replace(v_obs_movimiento_fondo, "'", "''") & "', "
        ' CBool turns the text into a Boolean that concatenates back as True or False; for
        ' example, "1" or "true" gives True. An empty or non-boolean string throws before any SQL
        ' is sent.
        query +=               cBool(v_es_ctacte)          & ", "
        ' CLng checks that each key is a number before it is embedded without quotes; "12.6"
        ' rounds to 13.
        query +=               cLng(v_fk_id_caja)          & ", "
        query +=               cLng(v_fk_id_operario)      & ", "
        query +=               cLng(v_fk_id_movimiento_fondo_tipo) & ") "

        guardarMovimientoFondo = conPostgreSQL.insercion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function actualizarMovimientoFondo(ByVal idMovimientoFondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query  = "UPDATE movimientos_fondos "
        ' The update rewrites only the date, description, observations, es_ctacte, operario and
        ' tipo. es_ingreso, es_egreso and fk_id_caja keep their stored values whatever the fields
        ' hold.
        query += "SET fec_movimiento_fondo = '" & v_fec_movimiento_fondo      & "', "
        query += "des_movimiento_fondo = '"     & Replace(v_des_movimiento_fondo, "'", "''") & "', "
        query += "obs_movimiento_fondo = '"     & Replace(v_obs_movimiento_fondo, "'", "''") & "', "
        query += "es_ctacte = "                 & cBool(v_es_ctacte)          & ", "
        query += "fk_id_operario = "            & cLng(v_fk_id_operario)      & ", "
        query += "fk_id_movimiento_fondo_tipo = " & cLng(v_fk_id_movimiento_fondo_tipo) & " "
        ' The row is chosen by the parameter, not by v_id_movimiento_fondo, so the current field
        ' values can be written to any id.
        query += "WHERE (id_movimiento_fondo = "& idMovimientoFondo           & ")"

        actualizarMovimientoFondo = conPostgreSQL.actualizacion(query)

        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Sub setes_egreso(ByVal es_egreso As String)
        v_es_egreso = es_egreso
    End Sub
    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub
    Public Sub setes_ingreso(ByVal es_ingreso As String)
        v_es_ingreso= es_ingreso
    End Sub
    Public Sub setobs_movimiento_fondo(ByVal obs_movimiento_fondo As String)
        v_obs_movimiento_fondo= obs_movimiento_fondo
    End Sub
    Public Sub setdes_movimiento_fondo(ByVal des_movimiento_fondo As String)
        v_des_movimiento_fondo= des_movimiento_fondo
    End Sub
    Public Sub setfec_movimiento_fondo(ByVal fec_movimiento_fondo As String)
        ' CDate parses the text with the current culture, and Format rewrites it as yyyy-MM-dd
        ' HH:mm:ss to match the pattern the SQL literals use. Text that cannot be parsed throws
        ' here rather than at save time.
        v_fec_movimiento_fondo= Format(CDate(fec_movimiento_fondo), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario= fk_id_operario
    End Sub
    Public Sub setfk_id_movimiento_fondo_tipo(ByVal fk_id_movimiento_fondo_tipo As String)
        v_fk_id_movimiento_fondo_tipo= fk_id_movimiento_fondo_tipo

    End Sub
    ''' <summary>
    ''' Loads one movement by id together with the descriptions of its operario, caja, tipo and
    ''' categoria, and overwrites every field the get methods read.
    ''' </summary>
    Public Sub getMovimientoFondo(ByVal idmovimiento_fondo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query  = "SELECT "
        query += "mf.id_movimiento_fondo, "
        query += "mf.fec_movimiento_fondo, "
        query += "mf.des_movimiento_fondo, "
        query += "mf.obs_movimiento_fondo, "
        query += "mf.fk_id_operario, "
        query += "o.des_operario, "
        query += "mf.fk_id_movimiento_fondo_tipo, "
        query += "mft.des_movimiento_fondo_tipo, "
        query += "mfc.des_movimiento_fondo_categoria, "
        query += "mf.fk_id_caja, "
        query += "c.des_caja, "
        query += "mf.es_ingreso, "
        query += "mf.es_egreso, "
        query += "mf.es_ctacte "
        query += "FROM movimientos_fondos AS mf, "
        query += "operarios AS o, "
        query += "movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc, "
        query += "cajas AS c "
        ' These conditions act as inner joins, so if the movement's operario, caja, tipo or the
        ' tipo's categoria has no row, the query returns nothing.
        query += "WHERE mf.fk_id_operario = o.id_operario "
        query += "AND mf.fk_id_caja = c.id_caja "
        query += "AND mf.fk_id_movimiento_fondo_tipo = mft.id_movimiento_fondo_tipo "
        query += "AND mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query += "AND mf.id_movimiento_fondo = " & idmovimiento_fondo            & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' This is the only place v_id_movimiento_fondo is assigned. The id goes through
        ' obtenerNumeroNoNulo, and every other column goes through obtenerValorNoNulo.
        v_id_movimiento_fondo       = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_fondo"))
        v_fec_movimiento_fondo      = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_movimiento_fondo"))
        v_des_movimiento_fondo      = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_fondo"))
        v_obs_movimiento_fondo      = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_movimiento_fondo"))
        v_fk_id_operario            = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario              = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fk_id_movimiento_fondo_tipo= util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo_tipo"))
        v_des_movimiento_fondo_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_fondo_tipo"))
        v_des_movimiento_fondo_categoria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_fondo_categoria"))
        v_es_egreso                 = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_egreso"))
        v_es_ctacte                 = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_es_ingreso                = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ingreso"))
        v_fk_id_caja                = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        v_des_caja                  = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja"))

    End Sub

    ''' <summary>
    ''' Option Strict Off converts the String field to Long implicitly on return. An empty field, as
    ''' left by nuevoMovimientoFondo, throws InvalidCastException.
    ''' </summary>
    Public Function getid_movimiento_fondo() As Long
        getid_movimiento_fondo = v_id_movimiento_fondo
    End Function
    Public Function getfec_movimiento_fondo() As String
        getfec_movimiento_fondo = v_fec_movimiento_fondo
    End Function
    Public Function getobs_movimiento_fondo() As String
        getobs_movimiento_fondo = v_obs_movimiento_fondo
    End Function
    ''' <summary>
    ''' This uses the same implicit String-to-Long conversion as getid_movimiento_fondo, with the
    ''' same failure on empty text.
    ''' </summary>
    Public Function getfk_id_operario() As Long
        getfk_id_operario = v_fk_id_operario
    End Function
    Public Function getdes_operario() As String
        getdes_operario = v_des_operario
    End Function
    Public Function getfk_id_movimiento_fondo_tipo() As Long
        getfk_id_movimiento_fondo_tipo = v_fk_id_movimiento_fondo_tipo
    End Function
    Public Function getdes_movimiento_fondo() As String
        getdes_movimiento_fondo = v_des_movimiento_fondo
    End Function
    Public Function getdes_movimiento_fondo_tipo() As String
        getdes_movimiento_fondo_tipo = v_des_movimiento_fondo_tipo
    End Function
    Public Function getdes_movimiento_fondo_categoria() As String
        getdes_movimiento_fondo_categoria = v_des_movimiento_fondo_categoria
    End Function
    Public Function getes_egreso() As String
        getes_egreso = v_es_egreso
    End Function
    Public Function getes_ctacte() As String
        getes_ctacte = v_es_ctacte
    End Function
    Public Function getes_ingreso() As String
        getes_ingreso = v_es_ingreso
    End Function
    ''' <summary>
    ''' Unlike the other key getters, this one returns the caja id as text without converting it.
    ''' </summary>
    Public Function getfk_id_caja() As String
        getfk_id_caja = v_fk_id_caja
    End Function
    Public Function getdes_caja() As String
        getdes_caja = v_des_caja
    End Function

    ''' <summary>
    ''' Deletes the row with the given id and returns what eliminacion reports; an id with no row
    ''' still runs the statement.
    ''' </summary>
    Public Function eliminarMovimiento_Fondo(ByVal idMovimientoFondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query  = "DELETE "
        query += "FROM movimientos_fondos "
        query += "WHERE (id_movimiento_fondo = " & idMovimientoFondo & ") "

        eliminarMovimiento_Fondo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True when at least one movement references the tipo, and in that case also sets the
    ''' message that getMensajedeError returns. A later False result does not clear that message.
    ''' </summary>
    Public Function existeTipo_en_MovimientoFondo(ByVal idMovimientoFondoTipo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query  = "SELECT * "
        query += "FROM movimientos_fondos "
        query += "WHERE (fk_id_movimiento_fondo_tipo = " & idMovimientoFondoTipo & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeTipo_en_MovimientoFondo = False
        Else
            existeTipo_en_MovimientoFondo = True
            MensajedeError = "El Tipo de Movimiento está relacionado a algun Movimiento !!"
        End If

        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Same check as for a tipo, but applied to an operario, and it leaves MensajedeError
    ''' unchanged.
    ''' </summary>
    Public Function existeOperario_en_MovimientosFondos(ByVal idOperario As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query  = "SELECT * "
        query += "FROM movimientos_fondos "
        query += "WHERE (fk_id_operario = " & idOperario & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeOperario_en_MovimientosFondos = False
        Else
            existeOperario_en_MovimientosFondos = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns True only when the id exists and its es_ctacte is false. A missing id and a row with
    ''' es_ctacte true both give False.
    ''' </summary>
    Public Function existeMovimientoFondo_EsCtaCteFalse(ByVal IDMF As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query  = "SELECT * "
        query += "FROM movimientos_fondos AS mf "
        query += "WHERE mf.id_movimiento_fondo   = " & IDMF    & " "
        query += "AND mf.es_ctacte  = False "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeMovimientoFondo_EsCtaCteFalse = False
        Else
            existeMovimientoFondo_EsCtaCteFalse = True
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
