' Stores, loads and deletes rows of Cheques_Propios_en_Pagos, each tying one own cheque to a
' payment and a cash box; clsCheque_Propio.eliminarCheque_Propio_sin_enlazar reads this table to
' keep linked cheques. The set methods fill the fields, which guardarCheque_Propio_en_Pago then
' inserts. Alternatively a row is loaded by its own id or by cheque id for the get methods. Each
' database method opens a new clsConectarPostgreSQL, runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsCheque_Propio_en_Pago

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    'Propiedades
    Private v_id_cheque_propio_en_pago As String
    Private v_fk_id_pago As String
    Private v_fk_id_cheque_propio As String
    Private v_fk_id_caja As String

    Public Sub nuevoCheque_Propio_en_Pago()
        v_id_cheque_propio_en_pago = ""
        v_fk_id_cheque_propio = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The three ids are converted with CLng while the query is built, so each must hold numeric
    ''' text; the row's own id is not supplied.
    ''' </summary>
    Public Function guardarCheque_Propio_en_Pago() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Cheques_Propios_en_Pagos "
        query = query & "(fk_id_pago, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_cheque_propio) "
        query = query & "VALUES (" & CLng(v_fk_id_pago) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_cheque_propio) & ") "

        guardarCheque_Propio_en_Pago = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_cheque_propio(ByVal fk_id_cheque_propio As String)
        v_fk_id_cheque_propio = fk_id_cheque_propio
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    ''' <summary>
    ''' This getter and the other id getters below convert the stored text to Long on return.
    ''' </summary>
    Public Function getfk_id_caja() As Long
        Return v_fk_id_caja
    End Function

    ''' <summary>
    ''' Loads a link row by its own id without reporting whether it was found; the fields are read
    ''' through getCampo after the connection is closed.
    ''' </summary>
    Public Sub getCheque_Propio_en_Pago(ByVal id_cheque_propio_en_pago As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cpp.id_cheque_propio_en_pago, "
        query = query & "cpp.fk_id_pago, "
        query = query & "cpp.fk_id_caja, "
        query = query & "cpp.fk_id_cheque_propio "
        query = query & "FROM Cheques_Propios_en_Pagos AS cpp "
        query = query & "WHERE cpp.id_cheque_propio_en_pago = " & id_cheque_propio_en_pago & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_cheque_propio_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio_en_pago"))
        v_fk_id_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ''' <summary>
    ''' Finds the link row of a cheque and loads its fields only when one exists, returning True. On
    ''' False the fields keep their earlier values, so check the result before using the getters.
    ''' </summary>
    Public Function getCheque_Propio_en_Pago_x_idChequePropio(ByVal idChequePropio As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cpp.id_cheque_propio_en_pago, "
        query = query & "cpp.fk_id_pago, "
        query = query & "cpp.fk_id_caja, "
        query = query & "cpp.fk_id_cheque_propio "
        query = query & "FROM Cheques_Propios_en_Pagos AS cpp "
        query = query & "WHERE cpp.fk_id_cheque_propio = " & idChequePropio & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            getCheque_Propio_en_Pago_x_idChequePropio = False
        Else
            getCheque_Propio_en_Pago_x_idChequePropio = True
            v_id_cheque_propio_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio_en_pago"))
            v_fk_id_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
            v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
            v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function getfk_id_cheque_propio() As Long
        Return v_fk_id_cheque_propio
    End Function

    Public Function getid_cheque_propio_en_pago() As Long
        Return v_id_cheque_propio_en_pago
    End Function

    Public Function getfk_id_pago() As Long
        Return v_fk_id_pago
    End Function

    ''' <summary>
    ''' Removes every link of one payment, however many cheques it had.
    ''' </summary>
    Public Function eliminarCheque_Propio_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Cheques_Propios_en_Pagos "
        query = query & "WHERE (fk_id_pago = " & fk_id_pago & ") "

        eliminarCheque_Propio_en_Pago_x_idPago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes every link of one cheque, whatever payment it was in. Together with
    ''' clsCheque_Propio.eliminarCheque_Propio, this clears a cheque and its payment links.
    ''' </summary>
    Public Function eliminarCheque_Propio_en_Pago(ByVal fk_id_cheque_propio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Cheques_Propios_en_Pagos "
        query = query & "WHERE (fk_id_cheque_propio = " & fk_id_cheque_propio & ") "

        eliminarCheque_Propio_en_Pago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
