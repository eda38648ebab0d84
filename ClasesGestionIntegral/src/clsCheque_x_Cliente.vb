' Records which client a cheque belongs to as rows of Cheques_x_Clientes, using the same
' set-then-save and load-then-get pattern as the other record classes. Each database method opens
' a new clsConectarPostgreSQL, runs one statement and closes it. existeCliente_en_Cheques reports
' whether any such row references a given client.
Imports ClasesConexionGestionIntegral

Public Class clsCheque_x_Cliente

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    'Propiedades
    Private v_id_cheque_x_cliente As String
    Private v_fk_id_cliente As String
    Private v_fk_id_cheque As String

    Public Sub nuevoCheque_x_Cliente()
        v_id_cheque_x_cliente = ""
        v_fk_id_cheque = ""
        v_fk_id_cliente = ""
    End Sub

    ''' <summary>
    ''' Try/Finally closes the connection even when CLng or insercion throws; the insertion result
    ''' is discarded, so callers get no success flag.
    ''' </summary>
    Public Sub guardarCheque_x_Cliente()

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Try
            query = "INSERT INTO Cheques_x_Clientes "
            query = query & "(fk_id_cheque, "
            query = query & "fk_id_cliente) "
            query = query & "VALUES (" & CLng(v_fk_id_cheque) & ", "
            query = query & CLng(v_fk_id_cliente) & ") "

            conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Sub

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        ' CLng checks the input as it is set and the number is stored back as text, e.g. 0042
        ' becomes 42; non-numeric text throws here rather than in guardarCheque_x_Cliente.
        v_fk_id_cheque = CLng(fk_id_cheque)
    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = CLng(fk_id_cliente)
    End Sub

    ''' <summary>
    ''' Loads one row by its own id without reporting whether it was found; the fields are read
    ''' after the connection is closed.
    ''' </summary>
    Public Sub getCheque_x_Cliente(ByVal id_cheque_x_cliente As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cxc.id_cheque_x_cliente, "
        query = query & "cxc.fk_id_cheque, "
        query = query & "cxc.fk_id_cliente "
        query = query & "FROM Cheques_x_Clientes AS cxc "
        query = query & "WHERE cxc.id_cheque_x_cliente = " & id_cheque_x_cliente & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_cheque_x_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_x_cliente"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))

    End Sub

    Public Function getid_cheque_x_cliente() As Long
        Return v_id_cheque_x_cliente
    End Function

    Public Function getfk_id_cheque() As Long
        Return v_fk_id_cheque
    End Function

    Public Function getfk_id_cliente() As Long
        Return v_fk_id_cliente
    End Function

    ''' <summary>
    ''' Deletes by the link row's own id and discards the result of eliminacion.
    ''' </summary>
    Public Sub eliminarCheque_x_Cliente(ByVal id_cheque_x_cliente As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Cheques_x_Clientes "
        query = query & "WHERE (id_cheque_x_cliente = " & id_cheque_x_cliente & ") "

        conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' True when at least one row references the client.
    ''' </summary>
    Public Function existeCliente_en_Cheques(ByVal idCliente As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Cheques_x_Clientes "
        query = query & "WHERE (fk_id_cliente = " & idCliente & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCliente_en_Cheques = False
        Else
            existeCliente_en_Cheques = True
        End If

        conPostgreSQL.closeConection()
    End Function

End Class
