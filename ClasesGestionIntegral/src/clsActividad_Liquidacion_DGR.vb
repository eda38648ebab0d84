' Keeps one row of actividades_liquidacion_dgr in string fields and moves it to and from
' PostgreSQL using SQL text built by concatenation. Callers fill the fields with the set methods,
' or blank them with nuevaActividad, then call guardar or actualizar. The loading methods
' (getActividad and the existe checks) copy a row's columns back into the same fields, where the
' get methods return them. The duplicate and existence checks leave a message in MensajedeError
' when they fail, which callers read with getMensajedeError. Every database method assigns a new
' connection object to conPostgreSQL, opens it, runs one statement and closes it, so no two calls
' share an open connection.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral
Public Class clsActividad_Liquidacion_DGR

    ''' <summary>
    ''' Helper whose obtenerValorNoNulo wraps every column value before it is stored in a field.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Only the failing branch of the duplicate and existence checks sets this, and none of them
    ''' clear it, so an old message survives a later successful check until limpiarMensajedeError is
    ''' called.
    ''' </summary>
    Dim MensajedeError As String
    Dim query As String
    
    ''' <summary>
    ''' Every row value is kept as text. activo and predeterminada become booleans through CBool
    ''' only when written, so by then they must hold convertible text such as "True" or "False".
    ''' </summary>
    Dim v_id_actividad_liquidacion_dgr As String
    Dim v_des_actividad_liquidacion_dgr As String
    Dim v_cod_actividad_liquidacion_dgr As String
    Dim v_predeterminada As String
    Dim v_activo As String

    ''' <summary>
    ''' Blanks every field. CBool("") throws InvalidCastException, so saving straight after this
    ''' without calling setactivo and setpredeterminada fails before any SQL runs.
    ''' </summary>
    Public Sub nuevaActividad_Liquidacion_DGR()

        v_id_actividad_liquidacion_dgr = ""
        v_des_actividad_liquidacion_dgr = ""
        v_cod_actividad_liquidacion_dgr = ""
        v_predeterminada = ""
        v_activo = ""

    End Sub

    ''' <summary>
    ''' Inserts a new row from the fields. id_actividad_liquidacion_dgr is left out of the column
    ''' list, so the database supplies it, and v_id_actividad_liquidacion_dgr is not updated here.
    ''' </summary>
    Public Sub guardarActividad_Liquidacion_DGR()

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO actividades_liquidacion_dgr "
        query &= "(des_actividad_liquidacion_dgr, "
        query &= "cod_actividad_liquidacion_dgr, "
        query &= "activo, "
        query &= "predeterminada) "
        ' Single quotes are doubled so the text stays inside its SQL literal: a'b is sent as
        ' 'a''b'.
        query &= "VALUES ('" & Replace(v_des_actividad_liquidacion_dgr, "'", "''") & "', "
        query &= "'" & Replace(v_cod_actividad_liquidacion_dgr, "'", "''") & "', "
        ' The CBool result concatenates as True or False, which PostgreSQL reads as a boolean
        ' literal. Numeric text also converts, so "1" becomes True, while other non-boolean text
        ' throws here.
        query &= CBool(v_activo) & ", "
        query &= CBool(v_predeterminada) & ") "
        conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Sub

    Public Function getMensajedeError() As String
        Return (MensajedeError)
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_actividad_liquidacion_dgr(ByVal des_actividad_liquidacion_dgr As String)
        v_des_actividad_liquidacion_dgr = des_actividad_liquidacion_dgr
    End Sub

    Public Sub setcod_actividad_liquidacion_dgr(ByVal cod_actividad_liquidacion_dgr As String)
        v_cod_actividad_liquidacion_dgr = cod_actividad_liquidacion_dgr
    End Sub

    Public Sub setpredeterminada(ByVal predeterminada As String)
        v_predeterminada = predeterminada
    End Sub

    Public Sub setactivo(ByVal activo As String)
        v_activo = activo
    End Sub

    ''' <summary>
    ''' Overwrites the four editable columns of row idALI with the current field values. The target
    ''' row comes only from the argument, never from v_id_actividad_liquidacion_dgr, and nothing
    ''' here reports when no row matches.
    ''' </summary>
    Public Sub actualizarActividad_Liquidacion_DGR(ByVal idALI As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE actividades_liquidacion_dgr  "
        query &= "SET des_actividad_liquidacion_dgr = '" & Replace(v_des_actividad_liquidacion_dgr, "'", "''") & "', "
        query &= "cod_actividad_liquidacion_dgr = '" & Replace(v_cod_actividad_liquidacion_dgr, "'", "''") & "', "
        query &= "activo = " & CBool(v_activo) & ", "
        query &= "predeterminada = " & CBool(v_predeterminada) & " "
        query &= "WHERE (id_actividad_liquidacion_dgr = " & idALI & ")"
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    Public Function getid_actividad_liquidacion_dgr() As String
        Return (v_id_actividad_liquidacion_dgr)
    End Function

    Public Function getdes_actividad_liquidacion_dgr() As String
        Return (v_des_actividad_liquidacion_dgr)
    End Function

    Public Function getpredeterminada() As String
        Return (v_predeterminada)
    End Function

    Public Function getcod_actividad_liquidacion_dgr() As String
        Return (v_cod_actividad_liquidacion_dgr)
    End Function

    Public Function getactivo() As String
        Return (v_activo)
    End Function

    ''' <summary>
    ''' Loads all five columns of row idALI into the fields, reading them after closeConection. This
    ''' method makes no emptiness check, unlike existeActividad_Liquidacion_DGR, which reports a
    ''' missing row.
    ''' </summary>
    Public Sub getActividad_Liquidacion_DGR(ByVal idALI As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_dgr, "
        query &= "des_actividad_liquidacion_dgr, "
        query &= "cod_actividad_liquidacion_dgr, "
        query &= "activo, "
        query &= "predeterminada "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE id_actividad_liquidacion_dgr = " & idALI & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_dgr"))
        v_des_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_dgr"))
        v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
        v_cod_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_dgr"))
        v_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("activo"))

    End Sub

    ''' <summary>
    ''' Returns the id of a row flagged predeterminada, or 0 when no row is flagged. If several rows
    ''' are flagged, it uses whichever row getCampo yields.
    ''' </summary>
    Public Function getIDCodigoActividadPredeterminada() As Long

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (predeterminada = True)"
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            getIDCodigoActividadPredeterminada = 0
        Else
            getIDCodigoActividadPredeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_dgr"))
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns True and sets the duplicate-name message when any row has exactly this description.
    ''' No id is excluded, so checking a row's own saved description against itself also returns
    ''' True.
    ''' </summary>
    Public Function esActividad_Liquidacion_DGRRepetida(ByVal des_actividad_liquidacion_dgr As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (des_actividad_liquidacion_dgr = '" & Replace(des_actividad_liquidacion_dgr, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            esActividad_Liquidacion_DGRRepetida = False
        Else
            MensajedeError = "Ya hay una Actividad cargada con ese nombre !!"
            esActividad_Liquidacion_DGRRepetida = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The update variant. The &lt;&gt; clause excludes the row being edited, so resaving row 7
    ''' with its unchanged description returns False, while another row holding that description
    ''' returns True.
    ''' </summary>
    Public Function esActividad_Liquidacion_DGRRepetidaActualizar(ByVal des_actividad_liquidacion_dgr As String, ByVal id_actividad_liquidacion_dgr As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (des_actividad_liquidacion_dgr = '" & Replace(des_actividad_liquidacion_dgr, "'", "''") & "')"
        query &= "AND (id_actividad_liquidacion_dgr <> " & id_actividad_liquidacion_dgr & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            esActividad_Liquidacion_DGRRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay una Actividad cargada con ese nombre !!"
            esActividad_Liquidacion_DGRRepetidaActualizar = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The same check as the description version, applied to the code column with its own message.
    ''' </summary>
    Public Function esCodigoActividad_Liquidacion_DGRRepetida(ByVal cod_actividad_liquidacion_dgr As String) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (cod_actividad_liquidacion_dgr = '" & Replace(cod_actividad_liquidacion_dgr, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            esCodigoActividad_Liquidacion_DGRRepetida = False
        Else
            MensajedeError = "Ya hay una Actividad cargada con ese Código !!"
            esCodigoActividad_Liquidacion_DGRRepetida = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The code check used for updates; it excludes the given id, as the description variant does.
    ''' </summary>
    Public Function esCodigoActividad_Liquidacion_DGRRepetidaActualizar(ByVal cod_actividad_liquidacion_dgr As String, ByVal id_actividad_liquidacion_dgr As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (cod_actividad_liquidacion_dgr = '" & Replace(cod_actividad_liquidacion_dgr, "'", "''") & "')"
        query &= "AND (id_actividad_liquidacion_dgr <> " & id_actividad_liquidacion_dgr & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            esCodigoActividad_Liquidacion_DGRRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay una Actividad cargada con ese Código !!"
            esCodigoActividad_Liquidacion_DGRRepetidaActualizar = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns whether row idALI exists and, if it does, loads its id, description, code and
    ''' predeterminada. activo is not selected, so v_activo keeps its previous value. On a missing
    ''' row the fields are left unchanged and the not-loaded message is set.
    ''' </summary>
    Public Function existeActividad_Liquidacion_DGR(ByVal idALI As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_dgr, "
        query &= "des_actividad_liquidacion_dgr, "
        query &= "cod_actividad_liquidacion_dgr, "
        query &= "predeterminada "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (id_actividad_liquidacion_dgr = " & idALI & ")"
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            existeActividad_Liquidacion_DGR = False
            MensajedeError = "La Actividad no está cargada !!"
        Else
            v_id_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_dgr"))
            v_des_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_dgr"))
            v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
            v_cod_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_dgr"))
            existeActividad_Liquidacion_DGR = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Loads the first flagged row into the fields when one exists, leaving v_activo untouched.
    ''' PostgreSQL casts the quoted 'True' to boolean, so this matches the same rows as the unquoted
    ''' True used in getIDCodigoActividadPredeterminada.
    ''' </summary>
    Public Function existeActividad_Liquidacion_DGR_Predeterminada() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_dgr, "
        query &= "des_actividad_liquidacion_dgr, "
        query &= "cod_actividad_liquidacion_dgr, "
        query &= "predeterminada "
        query &= "FROM actividades_liquidacion_dgr  "
        query &= "WHERE (predeterminada = 'True')"
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            existeActividad_Liquidacion_DGR_Predeterminada = False
        Else
            v_id_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_dgr"))
            v_des_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_dgr"))
            v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
            v_cod_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_dgr"))
            existeActividad_Liquidacion_DGR_Predeterminada = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Like the previous check, but ignores row idALI. With row 3 flagged and row 5 not, passing 3
    ''' returns False. Passing 5 returns True and loads row 3's values over the current fields. No
    ''' message is set either way.
    ''' </summary>
    Public Function existeActividad_Liquidacion_DGR_Predeterminada_Diferente(ByVal idALI As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_dgr, "
        query &= "des_actividad_liquidacion_dgr, "
        query &= "cod_actividad_liquidacion_dgr, "
        query &= "predeterminada "
        query &= "FROM actividades_liquidacion_dgr  "
        query &= "WHERE (predeterminada = 'True') "
        query &= "AND (id_actividad_liquidacion_dgr <> " & idALI & ")"
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio = True Then
            existeActividad_Liquidacion_DGR_Predeterminada_Diferente = False
        Else
            v_id_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_dgr"))
            v_des_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_dgr"))
            v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
            v_cod_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_dgr"))
            existeActividad_Liquidacion_DGR_Predeterminada_Diferente = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes row idALI without checking whether it was the default row, so
    ''' getIDCodigoActividadPredeterminada may return 0 afterwards.
    ''' </summary>
    Public Sub eliminarActividadLiquidacionDGR(ByVal idALI As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM actividades_liquidacion_dgr "
        query &= "WHERE (id_actividad_liquidacion_dgr = " & idALI & ")"
        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' Sets predeterminada on every row, since the UPDATE has no WHERE. strTrueFalse goes in as a
    ''' quoted literal, so it must be text PostgreSQL accepts as a boolean, such as True or False;
    ''' anything else makes the statement fail in the database.
    ''' </summary>
    Public Sub actualizarActividadPredeterminadaEnTodas(ByVal strTrueFalse As String)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE actividades_liquidacion_dgr  "
        query &= "SET predeterminada = '" & Replace(strTrueFalse, "'", "''") & "' "
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

End Class
