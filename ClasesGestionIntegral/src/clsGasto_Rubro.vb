' Keeps one expense category from the gastos_rubros table in memory as an id and a description,
' and moves it to and from PostgreSQL through conPostgreSQL. A caller sets the description with
' setdes_gasto_rubro, can check for a duplicate name, then inserts with guardarGastoRubro or
' rewrites an existing id with actualizarGastoRubro. getGastoRubro loads both fields by id. Every
' database method opens a new connection, builds its SQL in the shared query field, runs it and
' closes the connection. The check methods leave a message in MensajedeError, which stays until
' limpiarMensajedeError clears it.
Imports ClasesConexionGestionIntegral

Public Class clsGasto_Rubro

#Region "1. Declaro variables y objetos a utilizar en la clase..."
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Only the failing branches of the check methods set this, and a later passing check does not
    ''' reset it.
    ''' </summary>
    Dim MensajedeError As String
    Dim query As String

    'Atributos de la clase
    Dim v_des_gasto_rubro As String
    ''' <summary>
    ''' Kept as text and filled only by getGastoRubro. guardarGastoRubro does not update it after an
    ''' insert.
    ''' </summary>
    Dim v_id_gasto_rubro As String
#End Region

#Region "2. Funciones de inicialización, carga de datos, alta, baja y modificación..."
    ''' <summary>
    ''' Resets only the description, so v_id_gasto_rubro keeps whatever was last loaded.
    ''' </summary>
    Public Sub nuevaGastoRubro()
        v_des_gasto_rubro = ""
    End Sub

    Public Sub guardarGastoRubro()
        'Implementar los métodos de Insert desde la clase conPostgreSQL
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO gastos_rubros "
        query = query & "(des_gasto_rubro) "
        ' Doubling single quotes keeps the description inside the SQL literal, so Gas 'x' is sent
        ' as 'Gas ''x'''. The id column is left out and gets its value from the database.
        query = query & "VALUES ('" & Replace(v_des_gasto_rubro, "'", "''") & "') "

        conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Sub

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setdes_gasto_rubro(ByVal des_gasto_rubro As String)
        v_des_gasto_rubro = des_gasto_rubro
    End Sub

    Public Sub actualizarGastoRubro(ByVal idGastoRubro As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE gastos_rubros "
        query = query & "SET des_gasto_rubro = '" & Replace(v_des_gasto_rubro, "'", "''") & "' "
        ' The id is a Long, so it goes in unquoted: an id of 7 gives WHERE (id_gasto_rubro = 7).
        query = query & "WHERE (id_gasto_rubro = " & idGastoRubro & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()
    End Sub

    Public Function getid_gasto_rubro() As String
        GetId_gasto_rubro = v_id_gasto_rubro
    End Function

    Public Function getdes_gasto_rubro() As String
        getdes_gasto_rubro = v_des_gasto_rubro
    End Function

    Public Sub getGastoRubro(ByVal idGastoRubro As Long)
        'Implementar los métodos de Select desde la clase conPostgreSQL
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT gr.id_gasto_rubro, "
        query = query & "gr.des_gasto_rubro "
        query = query & "FROM gastos_rubros gr "
        query = query & "WHERE gr.id_gasto_rubro = " & idGastoRubro & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' If no row matched, these values depend on what getCampo and obtenerValorNoNulo return.
        ' existeGastoRubro is the way to confirm the id first.
        v_id_gasto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_gasto_rubro"))
        v_des_gasto_rubro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_gasto_rubro"))
    End Sub

    ''' <summary>
    ''' An exact text match on the description against every row. It returns True when at least one
    ''' row already has this name.
    ''' </summary>
    Public Function esGastoRubro_Repetido(ByVal des_gasto_rubro As String) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM gastos_rubros "
        query = query & "WHERE (des_gasto_rubro = '" & Replace(des_gasto_rubro, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esGastoRubro_Repetido = False
        Else
            MensajedeError = "La Categoría ya está cargada !!"
            esGastoRubro_Repetido = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The row being edited is excluded, so keeping a category's own name is not a duplicate.
    ''' Editing id 7 without changing its name gives False, but if id 3 already has the new name the
    ''' result is True.
    ''' </summary>
    Public Function esGastoRubro_RepetidoActualizar(ByVal des_gasto_rubro As String, ByVal id_gasto_rubro As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM gastos_rubros "
        query = query & "WHERE (des_gasto_rubro = '" & Replace(des_gasto_rubro, "'", "''") & "')"
        query = query & "AND (id_gasto_rubro <> " & id_gasto_rubro & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esGastoRubro_RepetidoActualizar = False
        Else
            MensajedeError = "La Categoría ya está cargada !!"
            esGastoRubro_RepetidoActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function

    Public Function existeGastoRubro(ByVal idGastoRubro As Long) As Boolean
        'Implementar los métodos de Select desde la clase conPostgreSQL
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM gastos_rubros "
        query = query & "WHERE (id_gasto_rubro = " & idGastoRubro & ") "

        conPostgreSQL.consultas(query)

        ' The message is set here when no row is found, the opposite case from the duplicate
        ' checks.
        If conPostgreSQL.estaVacio() Then
            existeGastoRubro = False
            MensajedeError = "La Categoría no está cargada !!"
        Else
            existeGastoRubro = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes without first checking that the row exists. existeGastoRubro tells beforehand
    ''' whether a row will be removed.
    ''' </summary>
    Public Sub eliminarGastoRubro(ByVal idGastoRubro As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM gastos_rubros "
        query = query & "WHERE (id_gasto_rubro = " & idGastoRubro & ") "

        conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Sub
#End Region

End Class
