' Holds one customer visit (date, observation text and customer id) and inserts, updates, reads
' and deletes it in the Clientes_Visitas table. The setters normalise input as it arrives: dates
' become yyyy-MM-dd text and observations are trimmed. existeClienteVisita builds its date with
' the same pattern, so its comparison matches what the setters produce. Each database method
' replaces the module-level conPostgreSQL with a new connection, runs concatenated SQL and closes
' it. The insert and the update close it in a Finally block, so a failing conversion or query
' still releases the connection.
Imports ClasesConexionGestionIntegral

Public Class clsCliente_Visita : Inherits Object
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_fec_cliente_visita As String

    Private v_obs_cliente_visita As String

    ''' <summary>
    ''' Only getClienteVisita assigns this; nuevoClienteVisita leaves it as it was.
    ''' </summary>
    Private v_id_cliente_visita As String

    Private v_fk_id_cliente As String

    ''' <summary>
    ''' Sets the other three fields to empty strings; saving or updating then throws on CLng("")
    ''' until setfk_id_cliente supplies numeric text.
    ''' </summary>
    Public Sub nuevoClienteVisita()
        v_fec_cliente_visita = ""
        v_obs_cliente_visita = ""
        v_fk_id_cliente = ""
    End Sub

    Public Function guardarClienteVisita() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "INSERT INTO Clientes_Visitas "
        query &= "(fk_id_cliente, "
        query &= "fec_cliente_visita, "
        query &= "obs_cliente_visita) "
        ' CLng turns the stored customer id text into a number; empty or non-numeric text throws
        ' before any SQL runs, and the Finally still closes the connection.
        query &= "VALUES (" & CLng(v_fk_id_cliente) & ", "
        ' The date goes in as the yyyy-MM-dd text that setfec_cliente_visita produced.
        query &= "'" & v_fec_cliente_visita & "', "
        ' Single quotes in the observation are doubled so the text stays one SQL literal.
        query &= "'" & Replace(v_obs_cliente_visita, "'", "''") & "') "

        guardarClienteVisita = conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Function

#Region "Validaciones"
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
#End Region

#Region "Defininciones de Tipos"
    Public Sub setfec_cliente_visita(fec_cliente_visita As String)
        ' CDate parses the text using the current culture and throws on text it cannot read; the
        ' result is stored as yyyy-MM-dd, the form the SQL here writes and compares.
        v_fec_cliente_visita = Format(CDate(fec_cliente_visita), "yyyy-MM-dd")
    End Sub

    Public Sub setobs_cliente_visita(obs_cliente_visita As String)
        v_obs_cliente_visita = obs_cliente_visita.Trim
    End Sub

    Public Sub setfk_id_cliente(fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
#End Region

#Region "Manejo de la BBDD..."
    Public Function actualizarClienteVisita(idClienteVisita As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "UPDATE Clientes_Visitas "
        query &= "SET fec_cliente_visita = '" & v_fec_cliente_visita & "', "
        query &= "obs_cliente_visita = '" & Replace(v_obs_cliente_visita, "'", "''") & "', "
        ' As in the insert, CLng throws on empty or non-numeric customer id text, and the Finally
        ' below still closes the connection.
        query &= "fk_id_cliente = " & CLng(v_fk_id_cliente) & " "
        query &= "WHERE (id_cliente_visita = " & idClienteVisita & ")"

        actualizarClienteVisita = conPostgreSQL.actualizacion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getid_cliente_visita() As String
        Return v_id_cliente_visita
    End Function

    Public Function getfec_cliente_visita() As String
        ' Trim throws a NullReferenceException while the field is still Nothing, i.e. before
        ' nuevoClienteVisita, the setter or getClienteVisita has assigned it.
        Return v_fec_cliente_visita.Trim
    End Function

    ''' <summary>
    ''' Same precondition as getfec_cliente_visita: the field must have been assigned before Trim is
    ''' called.
    ''' </summary>
    Public Function getobs_cliente_visita() As String
        Return v_obs_cliente_visita.Trim
    End Function

    Public Function getfk_id_cliente() As String
        Return v_fk_id_cliente
    End Function

    ''' <summary>
    ''' The join with clientes means that a visit whose customer row is absent returns no row at
    ''' all.
    ''' </summary>
    Public Sub getClienteVisita(idClienteVisita As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cv.id_cliente_visita, "
        query &= "cv.fec_cliente_visita, "
        query &= "cv.obs_cliente_visita, "
        query &= "cv.fk_id_cliente "
        query &= "FROM Clientes_Visitas cv, "
        query &= "clientes AS c "
        query &= "WHERE cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.id_cliente_visita = " & idClienteVisita & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Read after closeConection from the same conPostgreSQL instance that ran the SELECT.
        v_id_cliente_visita = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_cliente_visita"))
        v_fec_cliente_visita = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_cliente_visita"))
        v_obs_cliente_visita = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_cliente_visita"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
    End Sub

    ''' <summary>
    ''' Checks whether the customer already has a visit on that calendar day. The yyyy-MM-dd format
    ''' drops the DateTime's time part, so any time on the same date counts as a match.
    ''' </summary>
    Public Function existeClienteVisita(IDCliente As Long, dtFecha As DateTime) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Dim strFecha As String

        query = "SELECT * "
        query &= "FROM Clientes_Visitas cv "
        query &= "WHERE cv.fk_id_cliente = " & IDCliente & " "
        strFecha = Format(dtFecha, "yyyy-MM-dd")
        query &= "AND cv.fec_cliente_visita = '" & strFecha & "' "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeClienteVisita = False

        Else
            existeClienteVisita = True

        End If

        conPostgreSQL.closeConection()
    End Function

    Public Function eliminarClienteVisita(idClienteVisita As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Clientes_Visitas "
        query &= "WHERE (id_cliente_visita = " & idClienteVisita & ") "

        eliminarClienteVisita = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Removes every visit of one customer in a single statement and returns what eliminacion
    ''' reports.
    ''' </summary>
    Public Function eliminarClienteVisita_x_IDCliente(idCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Clientes_Visitas "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "

        eliminarClienteVisita_x_IDCliente = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function


#End Region


End Class
