' Maps one row of Cheques_en_Recibos, which ties a cheque to a receipt and a cash box, onto string
' fields that are filled by the set methods or by the two lookups and read back as Long through
' CLng getters. Each database method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens
' it, runs one concatenated statement and closes it before returning. Besides insert, lookup and
' delete, the class can move cheques to another cash box, either one cheque at a time or all
' cheques of a receipt. existeCheque_en_Recibo_x_IDRecibo only tests whether rows exist and
' changes no field.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ClasesConexionGestionIntegral

Public Class clsCheque_en_Recibo

    Private util As New clsUtilidades

    Dim MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' Ids are held as strings and converted with CLng only on output, so an empty string here
    ''' makes the matching getter or the insert throw.
    ''' </summary>
    Dim v_id_cheque_en_recibo, v_fk_id_recibo, v_fk_id_cheque As String
    Dim v_fk_id_caja As String

    ''' <summary>
    ''' Clears all four ids; getid_cheque_en_recibo has no setter, so it stays unusable until
    ''' getCheque_en_Recibo or getCheque_en_Recibo_x_idCheque loads a row.
    ''' </summary>
    Sub nuevoCheque_en_Recibo()
        v_id_cheque_en_recibo = ""
        v_fk_id_cheque = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The statement is built before the connection is opened, so a CLng failure on an unset id
    ''' throws before any connection is made.
    ''' </summary>
    Public Function guardarCheque_en_Recibo() As Boolean

        query = "INSERT INTO Cheques_en_Recibos "
        query &= "(fk_id_recibo, "
        query &= "fk_id_caja, "
        query &= "fk_id_cheque) "
        ' Example: recibo "7", caja "2" and cheque "30" give VALUES (7, 2, 30); the link's own id
        ' is not inserted from v_id_cheque_en_recibo.
        query &= "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query &= CLng(v_fk_id_caja) & ", "
        query &= CLng(v_fk_id_cheque) & ") "

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        guardarCheque_en_Recibo = conPostgreSQL.insercion(query)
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
    Sub setfk_id_recibo(fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    Sub setfk_id_caja(fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub


    Public Function getfk_id_caja() As Long
        getfk_id_caja = CLng(v_fk_id_caja)
    End Function

    ''' <summary>
    ''' No estaVacio test is made here, so a missing id is not reported to the caller.
    ''' </summary>
    Public Sub getCheque_en_Recibo(ByVal id_cheque_en_recibo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cr.id_cheque_en_recibo, "
        query &= "cr.fk_id_recibo, "
        query &= "cr.fk_id_caja, "
        query &= "cr.fk_id_cheque "
        query &= "FROM Cheques_en_Recibos AS cr "
        query &= "WHERE cr.id_cheque_en_recibo = " & id_cheque_en_recibo & " "

        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_cheque_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_recibo"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))

    End Sub

    ''' <summary>
    ''' SELECT * is enough because only emptiness is tested; one or more matching rows all give
    ''' True.
    ''' </summary>
    Public Function existeCheque_en_Recibo_x_IDRecibo(ByVal idRecibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Cheques_en_Recibos AS cr "
        query &= "WHERE cr.fk_id_recibo = " & idRecibo & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCheque_en_Recibo_x_IDRecibo = False
        Else
            existeCheque_en_Recibo_x_IDRecibo = True
        End If

        conPostgreSQL.closeConection()


    End Function

    ''' <summary>
    ''' On False the fields keep their previous values, so callers must check the result before
    ''' using the getters.
    ''' </summary>
    Public Function getCheque_en_Recibo_x_idCheque(ByVal idCheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cr.id_cheque_en_recibo, "
        query &= "cr.fk_id_recibo, "
        query &= "cr.fk_id_caja, "
        query &= "cr.fk_id_cheque "
        query &= "FROM Cheques_en_Recibos AS cr "
        query &= "WHERE cr.fk_id_cheque = " & idCheque & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            getCheque_en_Recibo_x_idCheque = False
        Else
            getCheque_en_Recibo_x_idCheque = True
            v_id_cheque_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_recibo"))
            v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function getfk_id_cheque() As Long
        getfk_id_cheque = CLng(v_fk_id_cheque)
    End Function

    Public Function getid_cheque_en_recibo() As Long
        getid_cheque_en_recibo = CLng(v_id_cheque_en_recibo)
    End Function

    Public Function getfk_id_recibo() As Long
        getfk_id_recibo = CLng(v_fk_id_recibo)
    End Function

    ''' <summary>
    ''' Removes every cheque link of the receipt in one statement; the result is whatever
    ''' eliminacion returns.
    ''' </summary>
    Public Function eliminarCheque_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Cheques_en_Recibos "
        query &= "WHERE (fk_id_recibo = " & fk_id_recibo & ") "

        eliminarCheque_en_Recibo_x_idRecibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Takes a cheque id and deletes each Cheques_en_Recibos row for that cheque, whatever receipt
    ''' it belongs to.
    ''' </summary>
    Public Function eliminarCheque_en_Recibo(ByVal fk_id_cheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Cheques_en_Recibos "
        query &= "WHERE (fk_id_cheque = " & fk_id_cheque & ") "

        eliminarCheque_en_Recibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Example: actualizarCaja(30, 5) runs UPDATE Cheques_en_Recibos SET fk_id_caja = 5 WHERE
    ''' (fk_id_cheque = 30); v_fk_id_caja is not changed, so a loaded object can disagree with the
    ''' table afterwards.
    ''' </summary>
    Public Function actualizarCaja(ByVal IDCheque As Long, ByVal idCaja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Cheques_en_Recibos "
        query &= "SET fk_id_caja = " & idCaja & " "
        query &= "WHERE (fk_id_cheque = " & IDCheque & ")"

        actualizarCaja = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Moves all cheques of one receipt to the given cash box at once, changing every matching row
    ''' rather than a single link.
    ''' </summary>
    Public Function actualizarCaja_x_IDRecibo(ByVal IDRecibo As Long, ByVal idCaja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Cheques_en_Recibos "
        query &= "SET fk_id_caja = " & idCaja & " "
        query &= "WHERE (fk_id_recibo = " & IDRecibo & ")"

        actualizarCaja_x_IDRecibo = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
