' Maps one row of the Cheques_en_Pagos table, which links a cheque to a payment and a cash box,
' onto a set of string fields. Callers either fill the fields through the set methods and call
' guardarCheque_en_Pago to insert, or load them with getCheque_en_Pago or
' getCheque_en_Pago_x_idCheque and read them back as Long through the get methods. Each database
' method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it, runs one statement built
' by string concatenation and closes it. The Long getters convert with CLng, so they throw on an
' empty string such as the one nuevoCheque_en_Pago leaves.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ClasesConexionGestionIntegral

Public Class clsCheque_en_Pago

    Private util As New clsUtilidades

    Dim MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' Ids are kept as strings and converted to Long only when written into SQL or returned by a
    ''' getter; an empty string marks a value not yet set or loaded.
    ''' </summary>
    Dim v_id_cheque_en_pago, v_fk_id_pago, v_fk_id_cheque As String
    Dim v_fk_id_caja As String

    ''' <summary>
    ''' After this reset, every CLng getter and guardarCheque_en_Pago throw on the empty strings
    ''' until the needed setters or a lookup fill the fields again.
    ''' </summary>
    Sub nuevoCheque_en_Pago()
        v_id_cheque_en_pago = ""
        v_fk_id_cheque = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
    End Sub

    Public Function guardarCheque_en_Pago() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL

        query = "INSERT INTO Cheques_en_Pagos "
        query &= "(fk_id_pago, "
        query &= "fk_id_caja, "
        query &= "fk_id_cheque) "
        ' Example: pago "12", caja "3" and cheque "45" give VALUES (12, 3, 45); id_cheque_en_pago
        ' is not in the column list, so v_id_cheque_en_pago plays no part in the insert.
        query &= "VALUES (" & CLng(v_fk_id_pago) & ", "
        query &= CLng(v_fk_id_caja) & ", "
        query &= CLng(v_fk_id_cheque) & ") "

        conPostgreSQL.openConection("")
        guardarCheque_en_Pago = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String

        Return MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    Sub setfk_id_cheque(fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
    End Sub
    Sub setfk_id_pago(fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Sub setfk_id_caja(fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub


    Public Function getfk_id_caja() As Long
        getfk_id_caja = CLng(v_fk_id_caja)
    End Function

    ''' <summary>
    ''' Unlike getCheque_en_Pago_x_idCheque, this lookup does not test estaVacio, so the caller gets
    ''' no signal when no row has that id.
    ''' </summary>
    Public Sub getCheque_en_Pago(ByVal id_cheque_en_pago As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cp.id_cheque_en_pago, "
        query &= "cp.fk_id_pago, "
        query &= "cp.fk_id_caja, "
        query &= "cp.fk_id_cheque "
        query &= "FROM Cheques_en_Pagos AS cp "
        query &= "WHERE cp.id_cheque_en_pago = " & id_cheque_en_pago & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_cheque_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_pago"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ''' <summary>
    ''' Returns False when no row links the cheque, leaving every field as it was; only on True do
    ''' the fields hold the found row.
    ''' </summary>
    Public Function getCheque_en_Pago_x_idCheque(ByVal idCheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cp.id_cheque_en_pago, "
        query &= "cp.fk_id_pago, "
        query &= "cp.fk_id_caja, "
        query &= "cp.fk_id_cheque "
        query &= "FROM Cheques_en_Pagos AS cp "
        query &= "WHERE cp.fk_id_cheque = " & idCheque & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            getCheque_en_Pago_x_idCheque = False
        Else
            getCheque_en_Pago_x_idCheque = True
            v_id_cheque_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_pago"))
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
            v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        End If

        ' The connection is closed after the fields are read, in both branches.
        conPostgreSQL.closeConection()

    End Function

    Public Function getfk_id_cheque() As Long
        getfk_id_cheque = CLng(v_fk_id_cheque)
    End Function

    Public Function getid_cheque_en_pago() As Long
        getid_cheque_en_pago = CLng(v_id_cheque_en_pago)
    End Function

    Public Function getfk_id_pago() As Long
        getfk_id_pago = CLng(v_fk_id_pago)
    End Function

    ''' <summary>
    ''' Deletes every link of the payment in one statement, so a payment carrying several cheques
    ''' loses all of them; the result is whatever eliminacion returns.
    ''' </summary>
    Public Function eliminarCheque_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Cheques_en_Pagos "
        query &= "WHERE (fk_id_pago = " & fk_id_pago & ") "

        eliminarCheque_en_Pago_x_idPago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Takes a cheque id, not a link id, and deletes each Cheques_en_Pagos row for that cheque.
    ''' </summary>
    Public Function eliminarCheque_en_Pago(ByVal fk_id_cheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Cheques_en_Pagos "
        query &= "WHERE (fk_id_cheque = " & fk_id_cheque & ") "

        eliminarCheque_en_Pago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function


End Class
