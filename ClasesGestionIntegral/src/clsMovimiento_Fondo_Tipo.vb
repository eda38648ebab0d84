''' <summary>
''' Holds one fund-movement type in string fields and moves it to and from the
''' movimientos_fondos_tipos table in PostgreSQL. Callers fill the fields through the set methods,
''' may check the description for duplicates, then call guardar or actualizar, each of which builds
''' SQL text from those fields. getMovimientoFondoTipo works the other way, loading one row joined
''' with its category into the same fields for the get methods. Every database method assigns a new
''' connection object to conPostgreSQL, opens it, runs one statement and closes it. The duplicate
''' and category checks leave a text in MensajedeError, read with getMensajedeError and cleared by
''' limpiarMensajedeError.
''' </summary>
Public Class clsMovimiento_Fondo_Tipo
    Private util As New clsUtilidades
    ''' <summary>
    ''' Validation text written by the duplicate and category checks only when they return true; a
    ''' false result leaves any earlier message in place.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    Private v_id_movimiento_fondo_tipo As String
    Private v_des_movimiento_fondo_tipo As String
    Private v_obs_movimiento_fondo_tipo As String
    Private v_es_ingreso As String
    Private v_es_egreso As String
    Private v_genera_asiento As String
    ''' <summary>
    ''' Category id kept as text; guardar and actualizar pass it through CLng, so it must hold a
    ''' numeric string before either is called.
    ''' </summary>
    Private v_fk_id_movimiento_fondo_categoria As String
    ''' <summary>
    ''' Filled only by getMovimientoFondoTipo from the joined category row; no insert or update
    ''' writes it.
    ''' </summary>
    Private v_des_movimiento_fondo_categoria As String
    ''' <summary>
    ''' Account id as text; a value of 0 is written to the database as null.
    ''' </summary>
    Private v_fk_id_plan_de_cuenta As String

    ''' <summary>
    ''' Blanks the id, description, observation, flags and category id to start a new record; since
    ''' CLng("") raises an error, the category id must be set again before
    ''' guardarMovimientoFondoTipo.
    ''' </summary>
    Public Sub nuevoMovimientoFondoTipo()
        v_id_movimiento_fondo_tipo = ""
        v_des_movimiento_fondo_tipo = ""
        v_obs_movimiento_fondo_tipo = ""
        v_genera_asiento = ""
        v_es_egreso = ""
        v_es_ingreso = ""
        v_fk_id_movimiento_fondo_categoria = ""
    End Sub
    ''' <summary>
    ''' Builds one INSERT from the fields and returns whatever insercion reports; the id column is
    ''' left out of the column list.
    ''' </summary>
    Public Function guardarMovimientoFondoTipo() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The Finally closes the connection even when CLng rejects a non-numeric id or insercion
        ' throws.
        Try
        ' Query INSERT INTO
        query = "INSERT INTO movimientos_fondos_tipos "
        query += "(des_movimiento_fondo_tipo, "
        query += "obs_movimiento_fondo_tipo, "
        query += "fk_id_movimiento_fondo_categoria, "
        query += "fk_id_plan_de_cuenta, "
        query += "genera_asiento, "
        query += "es_ingreso, "
        query += "es_egreso) "
        ' Single quotes are doubled so text stays inside its literal, e.g. a'b is written as
        ' 'a''b'.
        query += "VALUES ('" & Replace(v_des_movimiento_fondo_tipo, "'", "''") & "', "
        query += "'" & Replace(v_obs_movimiento_fondo_tipo, "'", "''") & "', "
        query += CLng(v_fk_id_movimiento_fondo_categoria) & ", "
        ' An account id of 0 becomes SQL null: "0" gives null, "15" gives 15; either branch adds
        ' the trailing comma so the values keep the column order above.
        If CLng(v_fk_id_plan_de_cuenta) <> 0 Then
            query += CLng(v_fk_id_plan_de_cuenta) & ", "
        Else
            query += "null,  "
        End If
        query += "'" & Replace(v_genera_asiento, "'", "''") & "', "
        query += "'" & Replace(v_es_ingreso, "'", "''") & "', "
        query += "'" & Replace(v_es_egreso, "'", "''") & "') "
        guardarMovimientoFondoTipo = conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every column of the row whose id is passed in, with the same quoting and null rules
    ''' as guardarMovimientoFondoTipo, and returns what actualizacion reports.
    ''' </summary>
    Public Function actualizarMovimientoFondoTipo(ByVal idMovimientoFondoTipo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try
        ' Query UPDATE
        query = "UPDATE movimientos_fondos_tipos "
        query += "SET des_movimiento_fondo_tipo = '" & Replace(v_des_movimiento_fondo_tipo, "'", "''") & "', "
        query += "obs_movimiento_fondo_tipo = '" & Replace(v_obs_movimiento_fondo_tipo, "'", "''") & "', "
        query += "fk_id_movimiento_fondo_categoria = " & CLng(v_fk_id_movimiento_fondo_categoria) & ", "
        query += "genera_asiento = '" & Replace(v_genera_asiento, "'", "''") & "', "
        If CLng(v_fk_id_plan_de_cuenta) <> 0 Then
            query += "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        Else
            query += "fk_id_plan_de_cuenta = null, "
        End If

        query += "es_ingreso = '" & Replace(v_es_ingreso, "'", "''") & "', "
        query += "es_egreso = '" & Replace(v_es_egreso, "'", "''") & "' "
        ' The target row comes from the parameter, not from v_id_movimiento_fondo_tipo, so the
        ' caller decides which row is changed.
        query += "WHERE (id_movimiento_fondo_tipo = " & idMovimientoFondoTipo & ")"
        actualizarMovimientoFondoTipo = conPostgreSQL.actualizacion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function
    ' Get y Sets
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setgenera_asiento(ByVal genera_asiento As String)
        v_genera_asiento = genera_asiento
    End Sub
    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub
    Public Sub setes_egreso(ByVal es_egreso As String)
        v_es_egreso = es_egreso
    End Sub
    Public Sub setes_ingreso(ByVal es_ingreso As String)
        v_es_ingreso = es_ingreso
    End Sub
    Public Sub setdes_movimiento_fondo_tipo(ByVal des_movimiento_fondo_tipo As String)
        v_des_movimiento_fondo_tipo = des_movimiento_fondo_tipo
    End Sub
    Public Sub setobs_movimiento_fondo_tipo(ByVal obs_movimiento_fondo_tipo As String)
        v_obs_movimiento_fondo_tipo = obs_movimiento_fondo_tipo
    End Sub
    Public Sub setfk_id_movimiento_fondo_categoria(ByVal fk_id_movimiento_fondo_categoria As String)
        v_fk_id_movimiento_fondo_categoria = fk_id_movimiento_fondo_categoria
    End Sub
    ' Select Movimiento_Fondo_Tipo por id
    Public Sub getMovimientoFondoTipo(ByVal idMovimientoFondoTipo As Long)
        ' Query SELECT
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' Loads the type with the given id; the join to movimientos_fondos_categorias means a type
        ' whose category row is absent yields no row.
        conPostgreSQL.openConection("")
        query = "SELECT "
        query += "mft.id_movimiento_fondo_tipo, "
        query += "mft.des_movimiento_fondo_tipo, "
        query += "mft.obs_movimiento_fondo_tipo, "
        query += "mft.fk_id_movimiento_fondo_categoria, "
        query += "mfc.des_movimiento_fondo_categoria, "
        query += "mft.fk_id_plan_de_cuenta, "
        query += "mft.genera_asiento, "
        query += "mft.es_ingreso, "
        query += "mft.es_egreso "
        query += "FROM movimientos_fondos_tipos AS mft, "
        query += "movimientos_fondos_categorias AS mfc "
        query += "WHERE mft.fk_id_movimiento_fondo_categoria = mfc.id_movimiento_fondo_categoria "
        query += "AND mft.id_movimiento_fondo_tipo = " & idMovimientoFondoTipo & " "
        conPostgreSQL.consultas(query)
        ' The connection is closed before the fields are read, so the getCampo calls read the
        ' result that consultas left in conPostgreSQL.
        conPostgreSQL.closeConection()
        ' Id and foreign-key columns go through obtenerNumeroNoNulo and text columns through
        ' obtenerValorNoNulo before being stored as strings.
        v_id_movimiento_fondo_tipo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_fondo_tipo"))

        v_des_movimiento_fondo_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_fondo_tipo"))
        v_obs_movimiento_fondo_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_movimiento_fondo_tipo"))
        v_es_egreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_egreso"))
        v_es_ingreso = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ingreso"))
        v_fk_id_movimiento_fondo_categoria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo_categoria"))
        v_des_movimiento_fondo_categoria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_movimiento_fondo_categoria"))
        v_genera_asiento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_asiento"))
        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
    End Sub
    ''' <summary>
    ''' Returns true when any existing row has exactly this description, using plain SQL equality,
    ''' so case and spacing must match; quotes are doubled as in guardar.
    ''' </summary>
    Public Function esMovimientoFondoTipoRepetida(ByVal des As String) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM movimientos_fondos_tipos "
        ' Arma el query con los datos 
        query += "WHERE (des_movimiento_fondo_tipo = '" & Replace(des, "'", "''") & "')"
        conPostgreSQL.consultas(query)
        ' An empty result means the name is free; any row found marks it as a duplicate and sets
        ' the message.
        If conPostgreSQL.estaVacio() Then
            esMovimientoFondoTipoRepetida = False
        Else
            MensajedeError = "Ya hay un Tipo cargado con ese nombre !!"
            esMovimientoFondoTipoRepetida = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Same check for an edit: the row with idMovimientoFondoTipo is excluded, so row 7 saved again
    ''' as "Caja" is not reported, while a different row named "Caja" is.
    ''' </summary>
    Public Function esMovimientoFondoTipoRepetidaActualizar(ByVal des As String, ByVal idMovimientoFondoTipo As Long) As Boolean
        ' La función devuelve false si NO esta repetida, true si se repite
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM movimientos_fondos_tipos "
        query += "WHERE (des_movimiento_fondo_tipo = '" & Replace(des, "'", "''") & "')"
        query += "AND (id_movimiento_fondo_tipo <> " & idMovimientoFondoTipo & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            esMovimientoFondoTipoRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay un Tipo cargado con ese nombre !!"
            esMovimientoFondoTipoRepetidaActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' The id is held as text and converted to Long on return, so it needs a numeric value such as
    ''' one loaded by getMovimientoFondoTipo; the empty string left by nuevoMovimientoFondoTipo
    ''' cannot be converted.
    ''' </summary>
    Public Function getid_movimiento_fondo_tipo() As Long
        Return v_id_movimiento_fondo_tipo
    End Function
    Public Function getdes_movimiento_fondo_tipo() As String
        Return v_des_movimiento_fondo_tipo
    End Function
    Public Function getes_egreso() As String
        Return v_es_egreso
    End Function
    Public Function getgenera_asiento() As String
        Return v_genera_asiento
    End Function
    Public Function getfk_id_plan_de_cuenta() As String
        Return v_fk_id_plan_de_cuenta
    End Function
    Public Function getobs_movimiento_fondo_tipo() As String
        Return v_obs_movimiento_fondo_tipo
    End Function
    Public Function getes_ingreso() As String
        Return v_es_ingreso
    End Function
    Public Function getfk_id_movimiento_fondo_categoria() As String
        Return v_fk_id_movimiento_fondo_categoria
    End Function
    Public Function getdes_movimiento_fondo_categoria() As String
        Return v_des_movimiento_fondo_categoria
    End Function

    ''' <summary>
    ''' Deletes the row with the given id and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarMovimientoFondoTipo(ByVal idMovimientoFondoTipo As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Query DELETE FROM
        query = "DELETE "
        query += "FROM movimientos_fondos_tipos "
        query += "WHERE (id_movimiento_fondo_tipo = " & idMovimientoFondoTipo & ") "
        eliminarMovimientoFondoTipo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns true when at least one type references the given category id, and then sets a
    ''' message saying the category is in use.
    ''' </summary>
    Public Function existeCategoria_en_MovimientoFondoTipo(ByVal idMovimientoFondoCategoria As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query += "FROM movimientos_fondos_tipos "
        query += "WHERE (fk_id_movimiento_fondo_categoria = " & idMovimientoFondoCategoria & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            existeCategoria_en_MovimientoFondoTipo = False
        Else
            existeCategoria_en_MovimientoFondoTipo = True
            MensajedeError = "La Categoría está relacionado a algun Tipo de Movimiento !!"
        End If
        conPostgreSQL.closeConection()
    End Function
End Class
