' Keeps one customer type, an id and a description, in memory and moves it to and from the
' clientes_tipos table. Callers set the description with setdes_cliente_tipo, then run
' esTipoRepetida or esTipoRepetidaActualizar, which store a message for getMensajedeError when
' they find a duplicate. After that check, guardarTipo, guardarTipoConID or actualizarTipo write
' the row. Each database method builds its SQL by concatenation, assigns a new
' clsConectarPostgreSQL to the module-level conPostgreSQL and closes it before returning; getTipo
' reads its fields from that same object after closing it.
Imports ClasesConexionGestionIntegral

Public Class clsCliente_Tipo : Inherits Object
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Filled by getTipo, and by esTipoRepetida when it finds a match; nuevaTipo does not reset it.
    ''' </summary>
    Private v_id_cliente_tipo As String
    Private v_des_cliente_tipo As String

    ''' <summary>
    ''' Clears only the description, so an id loaded earlier can still be read through
    ''' getid_cliente_tipo.
    ''' </summary>
    Public Sub nuevaTipo()
        v_des_cliente_tipo = ""
    End Sub

    Public Function guardarTipo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO clientes_tipos "
        query &= "(des_cliente_tipo) "
        ' Single quotes are doubled so the text stays one SQL literal, e.g. Tipo 'A' is written as
        ' 'Tipo ''A'''.
        query &= "VALUES ('" & Replace(v_des_cliente_tipo, "'", "''") & "') "

        guardarTipo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Same insert as guardarTipo, but it writes the id passed by the caller instead of leaving the
    ''' id to the table.
    ''' </summary>
    Public Function guardarTipoConID(IDT As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO clientes_tipos "
        query &= "(id_cliente_tipo, "
        query &= "des_cliente_tipo) "
        query &= "VALUES (" & IDT & ", "
        query &= "'" & Replace(v_des_cliente_tipo, "'", "''") & "') "


        guardarTipoConID = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

#Region "Validaciones"
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function


    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
#End Region

    Public Sub setdes_cliente_tipo(des_cliente_tipo As String)
        v_des_cliente_tipo = des_cliente_tipo
    End Sub

    ''' <summary>
    ''' Writes the stored description onto the row with that id; run esTipoRepetidaActualizar first
    ''' to keep names distinct.
    ''' </summary>
    Public Sub actualizarTipo(idClienteTipo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE clientes_tipos "
        query &= "SET des_cliente_tipo = '" & Replace(v_des_cliente_tipo, "'", "''") & "' "
        query &= "WHERE (id_cliente_tipo = " & idClienteTipo & ")"

        conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Sub

    Public Function getid_cliente_tipo() As String
        Return v_id_cliente_tipo
    End Function

    Public Function getdes_cliente_tipo() As String
        Return v_des_cliente_tipo
    End Function

    Public Sub getTipo(idClienteTipo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cz.id_cliente_tipo, "
        query &= "cz.des_cliente_tipo "
        query &= "FROM clientes_tipos AS cz "
        query &= "WHERE cz.id_cliente_tipo = " & idClienteTipo & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Read after closeConection from the same conPostgreSQL instance that ran the SELECT, each
        ' value going through obtenerValorNoNulo.
        v_id_cliente_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_tipo"))
        v_des_cliente_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cliente_tipo"))

    End Sub


    ''' <summary>
    ''' Exact-match check on the description. On a hit it sets MensajedeError and stores the
    ''' existing row's id, so getid_cliente_tipo then returns the duplicate's id. A miss does not
    ''' clear the message, so call limpiarMensajedeError between checks.
    ''' </summary>
    Public Function esTipoRepetida(des_cliente_tipo As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_tipos "
        query &= "WHERE (des_cliente_tipo = '" & Replace(des_cliente_tipo, "'", "''") & "')"

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esTipoRepetida = False
        Else
            MensajedeError = "Ya hay un Tipo con ese nombre !!"
            v_id_cliente_tipo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_tipo"))
            esTipoRepetida = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' For edits: the id_cliente_tipo &lt;&gt; condition skips the row being edited, so saving a
    ''' type under its own unchanged name is not reported as a duplicate. Unlike esTipoRepetida, it
    ''' leaves v_id_cliente_tipo untouched.
    ''' </summary>
    Public Function esTipoRepetidaActualizar(des_cliente_tipo As String, id_cliente_tipo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM clientes_tipos "
        query &= "WHERE (des_cliente_tipo = '" & Replace(des_cliente_tipo, "'", "''") & "')"
        query &= "AND (id_cliente_tipo <> " & id_cliente_tipo & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            esTipoRepetidaActualizar = False
        Else
            MensajedeError = "Ya hay un Tipo con ese nombre !!"
            esTipoRepetidaActualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function

    Public Sub eliminarTipo(idClienteTipo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM clientes_tipos "
        query &= "WHERE (id_cliente_tipo = " & idClienteTipo & ")"

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

End Class
