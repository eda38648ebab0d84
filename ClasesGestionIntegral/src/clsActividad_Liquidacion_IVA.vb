' Keeps one row of the actividades_liquidacion_iva table in memory as string fields and moves it
' to and from PostgreSQL through clsConectarPostgreSQL. Callers fill the fields with the set
' methods, then save with guardarActividad_Liquidacion_IVA or actualizarActividad_Liquidacion_IVA;
' they load with getActividad_Liquidacion_IVA or the existe methods, then read with the get
' methods. The duplicate and existence checks return a Boolean and, when the answer should stop
' the caller, leave a Spanish message in MensajedeError. Each database method assigns a new
' connection object to conPostgreSQL, opens it, runs one SQL string built by concatenation and
' closes it.
Imports System.Data.OleDb
Imports ClasesConexionGestionIntegral


Public Class clsActividad_Liquidacion_IVA

    ''' <summary>
    ''' Only used for obtenerValorNoNulo when copying query columns into the fields.
    ''' </summary>
    Private util As New clsUtilidades

    ''' <summary>
    ''' Set by the check methods; only limpiarMensajedeError clears it, so an old message survives a
    ''' later check that passes unless the caller clears it first.
    ''' </summary>
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Every column is held as text, including activo and predeterminada, which the save methods
    ''' turn into booleans with CBool, so those two must hold text such as True or False.
    ''' </summary>
    Private v_id_actividad_liquidacion_iva As String
    Private v_des_actividad_liquidacion_iva As String
    Private v_cod_actividad_liquidacion_iva As String
    Private v_predeterminada As String
    Private v_activo As String


    ''' <summary>
    ''' Example: it's becomes it''s, so the value stays inside the surrounding quotes of the
    ''' literal; used on each text value and search term put into a query.
    ''' </summary>
    Private Function textoSQL(ByVal valor As String) As String
        'Duplica las comillas simples para usar el valor dentro de un literal SQL
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Clears all fields; activo and predeterminada become empty, and CBool of an empty string
    ''' throws, so setactivo and setpredeterminada must be called before saving.
    ''' </summary>
    Public Sub nuevaActividad_Liquidacion_IVA()

        v_id_actividad_liquidacion_iva = ""
        v_des_actividad_liquidacion_iva = ""
        v_cod_actividad_liquidacion_iva = ""
        v_predeterminada = ""
        v_activo = ""

    End Sub

    Public Sub guardarActividad_Liquidacion_IVA()

        ' The connection object is replaced on every call, so conPostgreSQL holds whatever the
        ' latest call left in it.
        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        ' openConection runs before the Try, so only failures from here on, including a CBool cast
        ' error, still reach closeConection.
        Try
        ' The id column is not listed, so the database supplies it and
        ' v_id_actividad_liquidacion_iva is not updated; MaximoValor in
        ' clsActividades_Liquidacion_IVA returns the highest id.
        query = "INSERT INTO actividades_liquidacion_iva "

        query = query + "(des_actividad_liquidacion_iva, "
        query = query + "cod_actividad_liquidacion_iva, "
        query = query + "activo, "
        query = query + "predeterminada) "

        query = query + "VALUES ('" + textoSQL(v_des_actividad_liquidacion_iva) + "', "
        query = query + "'" + textoSQL(v_cod_actividad_liquidacion_iva) + "', "
        ' CBool of the text True gives True and CStr prints it unquoted as True, which PostgreSQL
        ' reads as a boolean literal.
        query = query + CStr(CBool(v_activo)) + ", "
        query = query + CStr(CBool(v_predeterminada)) + ") "

        conPostgreSQL.insercion(query)

        Finally
        'Desconecto la base
        conPostgreSQL.closeConection()
        End Try

    End Sub

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_actividad_liquidacion_iva(ByVal des_actividad_liquidacion_iva As String)
        v_des_actividad_liquidacion_iva = des_actividad_liquidacion_iva
    End Sub

    Public Sub setcod_actividad_liquidacion_iva(ByVal cod_actividad_liquidacion_iva As String)
        v_cod_actividad_liquidacion_iva = cod_actividad_liquidacion_iva
    End Sub

    Public Sub setpredeterminada(ByVal predeterminada As String)
        v_predeterminada = predeterminada
    End Sub

    Public Sub setactivo(ByVal activo As String)
        v_activo = activo
    End Sub


    ''' <summary>
    ''' Writes the current fields over the row with id idALI; v_id_actividad_liquidacion_iva is not
    ''' used, so the target comes only from the argument. Run the Actualizar duplicate checks with
    ''' the same id first.
    ''' </summary>
    Public Sub actualizarActividad_Liquidacion_IVA(ByVal idALI As Long)

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        Try
        query = "UPDATE actividades_liquidacion_iva  "
        query = query + "SET des_actividad_liquidacion_iva = '" + textoSQL(v_des_actividad_liquidacion_iva) + "', "
        query = query + "cod_actividad_liquidacion_iva = '" + textoSQL(v_cod_actividad_liquidacion_iva) + "', "
        query = query + "activo = " + CStr(CBool(v_activo)) + ", "
        query = query + "predeterminada = " + CStr(CBool(v_predeterminada)) + " "
        ' An id that matches no row updates nothing, and no error is raised here.
        query = query + "WHERE (id_actividad_liquidacion_iva = " + CStr(idALI) + ")"
        conPostgreSQL.actualizacion(query)

        Finally
        'Desconecto la base
        conPostgreSQL.closeConection()
        End Try

    End Sub


    Public Function getid_actividad_liquidacion_iva() As String
        getid_actividad_liquidacion_iva = v_id_actividad_liquidacion_iva
    End Function

    Public Function getdes_actividad_liquidacion_iva() As String
        Return v_des_actividad_liquidacion_iva
    End Function

    Public Function getpredeterminada() As String
        Return v_predeterminada
    End Function

    Public Function getcod_actividad_liquidacion_iva() As String
        Return v_cod_actividad_liquidacion_iva
    End Function

    Public Function getactivo() As String
        Return v_activo
    End Function

    ''' <summary>
    ''' Loads the row with id idALI into all five fields, each passed through obtenerValorNoNulo;
    ''' unlike existeActividad_Liquidacion_IVA it also fills v_activo but gives no result saying
    ''' whether the row was found.
    ''' </summary>
    Public Sub getActividad_Liquidacion_IVA(ByVal idALI As Long)

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_iva, "
        query = query + "des_actividad_liquidacion_iva, "
        query = query + "cod_actividad_liquidacion_iva, "
        query = query + "activo, "
        query = query + "predeterminada "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE id_actividad_liquidacion_iva = " + CStr(idALI) + " "
        conPostgreSQL.consultas(query)
        'Desconecto la base
        conPostgreSQL.closeConection()

        v_id_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_iva"))
        v_des_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_iva"))
        v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
        v_cod_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_iva"))
        v_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("activo"))
    End Sub

    ''' <summary>
    ''' For inserts: True when any row already has exactly this description, and then sets
    ''' MensajedeError; False leaves the message as it was.
    ''' </summary>
    Public Function esActividad_Liquidacion_IVARepetida(ByVal des_actividad_liquidacion_iva As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL


        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (des_actividad_liquidacion_iva = '" + textoSQL(des_actividad_liquidacion_iva) + "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            esActividad_Liquidacion_IVARepetida = False
        Else
            esActividad_Liquidacion_IVARepetida = True
            MensajedeError = "Ya hay una Actividad cargada con ese nombre !!"
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' For updates the edited row is excluded by id, so saving row 5 with its own unchanged
    ''' description returns False, while another row with that description returns True.
    ''' </summary>
    Public Function esActividad_Liquidacion_IVARepetidaActualizar(ByVal des_actividad_liquidacion_iva As String, ByVal id_actividad_liquidacion_iva As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL


        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (des_actividad_liquidacion_iva = '" + textoSQL(des_actividad_liquidacion_iva) + "')"
        query = query + "AND (id_actividad_liquidacion_iva <> " + CType(id_actividad_liquidacion_iva, String) + ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            esActividad_Liquidacion_IVARepetidaActualizar = False
        Else
            esActividad_Liquidacion_IVARepetidaActualizar = True
            MensajedeError = "Ya hay una Actividad cargada con ese nombre !!"
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same as the description check but on the code column, with its own message.
    ''' </summary>
    Public Function esCodigoActividad_Liquidacion_IVARepetida(ByVal cod_actividad_liquidacion_iva As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL


        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (cod_actividad_liquidacion_iva = '" + textoSQL(cod_actividad_liquidacion_iva) + "')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            esCodigoActividad_Liquidacion_IVARepetida = False
        Else
            esCodigoActividad_Liquidacion_IVARepetida = True
            MensajedeError = "Ya hay una Actividad cargada con ese Código !!"
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Update form of the code check, excluding the row being edited in the same way.
    ''' </summary>
    Public Function esCodigoActividad_Liquidacion_IVARepetidaActualizar(ByVal cod_actividad_liquidacion_iva As String, ByVal id_actividad_liquidacion_iva As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL


        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (cod_actividad_liquidacion_iva = '" + textoSQL(cod_actividad_liquidacion_iva) + "')"
        query = query + "AND (id_actividad_liquidacion_iva <> " + CType(id_actividad_liquidacion_iva, String) + ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            esCodigoActividad_Liquidacion_IVARepetidaActualizar = False
        Else
            esCodigoActividad_Liquidacion_IVARepetidaActualizar = True
            MensajedeError = "Ya hay una Actividad cargada con ese Código !!"
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns the id of a row marked predeterminada, or 0 when there is none; the text from
    ''' obtenerValorNoNulo is converted implicitly to Long.
    ''' </summary>
    Public Function getIDCodigoActividadPredeterminada() As Long

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (predeterminada = True)"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            getIDCodigoActividadPredeterminada = 0
        Else
            getIDCodigoActividadPredeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_iva"))
        End If
        'Desconecto la base
        conPostgreSQL.closeConection()

    End Function



    ''' <summary>
    ''' True when the row exists, and then loads id, description, code and predeterminada but leaves
    ''' v_activo as it was; False sets MensajedeError instead.
    ''' </summary>
    Public Function existeActividad_Liquidacion_IVA(ByVal idALI As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        conPostgreSQL.openConection("")

        query = "SELECT id_actividad_liquidacion_iva, "
        query = query + "des_actividad_liquidacion_iva, "
        query = query + "cod_actividad_liquidacion_iva, "
        query = query + "predeterminada "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (id_actividad_liquidacion_iva = " + CStr(idALI) + ")"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeActividad_Liquidacion_IVA = False
            MensajedeError = "La Actividad no está cargada !!"
        Else
            v_id_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_iva"))
            v_des_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_iva"))
            v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
            v_cod_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_iva"))
            existeActividad_Liquidacion_IVA = True
        End If
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Finds a row marked predeterminada and loads it as existeActividad_Liquidacion_IVA does;
    ''' False leaves the fields untouched and sets no message.
    ''' </summary>
    Public Function existeActividad_Liquidacion_IVA_Predeterminada() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_actividad_liquidacion_iva, "
        query = query + "des_actividad_liquidacion_iva, "
        query = query + "cod_actividad_liquidacion_iva, "
        query = query + "predeterminada "
        query = query + "FROM actividades_liquidacion_iva  "
        query = query + "WHERE (predeterminada = 'True')"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeActividad_Liquidacion_IVA_Predeterminada = False
        Else
            v_id_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_iva"))
            v_des_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_iva"))
            v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
            v_cod_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_iva"))
            existeActividad_Liquidacion_IVA_Predeterminada = True
        End If
        'Desconecto la base
        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Ignores the row idALI, so it tells whether some other row is already the default; on True
    ''' the fields are overwritten with that other row, not with idALI.
    ''' </summary>
    Public Function existeActividad_Liquidacion_IVA_Predeterminada_Diferente(ByVal idALI As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT id_actividad_liquidacion_iva, "
        query = query + "des_actividad_liquidacion_iva, "
        query = query + "cod_actividad_liquidacion_iva, "
        query = query + "predeterminada "
        query = query + "FROM actividades_liquidacion_iva  "
        query = query + "WHERE (predeterminada = 'True') "
        query = query + "AND (id_actividad_liquidacion_iva <> " + CStr(idALI) + ")"
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeActividad_Liquidacion_IVA_Predeterminada_Diferente = False
        Else
            v_id_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_actividad_liquidacion_iva"))
            v_des_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_actividad_liquidacion_iva"))
            v_predeterminada = util.obtenerValorNoNulo(conPostgreSQL.getCampo("predeterminada"))
            v_cod_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_actividad_liquidacion_iva"))
            existeActividad_Liquidacion_IVA_Predeterminada_Diferente = True
        End If
        'Desconecto la base
        conPostgreSQL.closeConection()

    End Function
    ''' <summary>
    ''' Deletes by id with no existence check; an id that matches nothing deletes nothing.
    ''' </summary>
    Public Sub eliminarActividadLiquidacionIVA(ByVal idALI As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM actividades_liquidacion_iva "
        query = query + "WHERE (id_actividad_liquidacion_iva = " + CStr(idALI) + ")"
        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' No WHERE clause: every row gets the same predeterminada value. Passing False clears the
    ''' default from all rows, after which one row can be marked through
    ''' actualizarActividad_Liquidacion_IVA.
    ''' </summary>
    Public Sub actualizarActividadPredeterminadaEnTodas(ByVal strTrueFalse As String)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE actividades_liquidacion_iva  "
        ' The value is sent as a quoted literal, so strTrueFalse must be text PostgreSQL accepts
        ' as a boolean.
        query = query + "SET predeterminada = '" + textoSQL(strTrueFalse) + "' "
        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

End Class
