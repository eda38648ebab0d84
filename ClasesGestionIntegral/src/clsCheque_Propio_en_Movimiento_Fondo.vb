' Keeps one row of Cheques_Propios_en_movimientos_fondos in memory. The row links an own cheque, a
' funds movement and a cash box, and is held as three foreign-key strings plus the row id. Callers
' either fill the keys with the set methods and insert them, or load a row by row id or by cheque
' id and read it back through the Long getters. Each database method assigns a new
' clsConectarPostgreSQL to conPostgreSQL, opens it, runs one statement and closes it, so no
' connection stays open between calls.
Imports ClasesConexionGestionIntegral

Public Class clsCheque_Propio_en_Movimiento_Fondo
    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String '//// Cadena de consulta
    ''' <summary>
    ''' The values are kept as strings and converted with CLng only when written to SQL or returned
    ''' by a getter. An empty string makes CLng throw InvalidCastException.
    ''' </summary>
    Dim v_id_cheque_propio_en_movimiento_fondo, v_fk_id_movimiento_fondo, v_fk_id_cheque_propio, v_fk_id_caja As String
    ''' <summary>
    ''' Resets every field to an empty string, so each Long getter throws until a set method or a
    ''' load puts a number back.
    ''' </summary>
    Public Sub nuevoCheque_Propio_en_movimiento_fondo()
        v_id_cheque_propio_en_movimiento_fondo = ""
        v_fk_id_cheque_propio = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""
    End Sub


    ''' <summary>
    ''' The row's own id column is not in the insert list, so only the three keys are written. With
    ''' the keys set to "7", "3" and "15", the statement ends in VALUES (7, 3, 15). The Boolean from
    ''' insercion is returned after the connection is closed.
    ''' </summary>
    Public Function guardarCheque_Propio_en_MovimientoFondo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Cheques_Propios_en_movimientos_fondos "
        query += "(fk_id_movimiento_fondo, "
        query += "fk_id_caja, "
        query += "fk_id_cheque_propio) "
        query += "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "
        query += CLng(v_fk_id_caja) & ", "
        query += CLng(v_fk_id_cheque_propio) & ") "
        guardarCheque_Propio_en_MovimientoFondo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    Public Sub setfk_id_cheque_propio(ByVal fk_id_cheque_propio As String)
        v_fk_id_cheque_propio = fk_id_cheque_propio
    End Sub
    Public Sub setfk_id_movimiento_fondo(ByVal fk_id_movimiento_fondo As String)
        v_fk_id_movimiento_fondo = fk_id_movimiento_fondo
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Function getfk_id_caja() As Long
        getfk_id_caja = CLng(v_fk_id_caja)
    End Function
    ''' <summary>
    ''' Loads by primary key without checking whether a row came back, unlike the lookup by cheque
    ''' id below.
    ''' </summary>
    Public Sub getCheque_Propio_en_MovimientoFondo(ByVal id_cheque_propio_en_movimiento_fondo As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cpmf.id_cheque_propio_en_movimiento_fondo, "
        query += "cpmf.fk_id_movimiento_fondo, "
        query += "cpmf.fk_id_caja, "
        query += "cpmf.fk_id_cheque_propio "
        query += "FROM Cheques_Propios_en_movimientos_fondos AS cpmf "
        query += "WHERE cpmf.id_cheque_propio_en_movimiento_fondo = " & id_cheque_propio_en_movimiento_fondo & " "

        conPostgreSQL.consultas(query)
        ' The fields are read after closeConection, so this relies on the connection object
        ' keeping its last result once closed.
        conPostgreSQL.closeConection()
        v_id_cheque_propio_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio_en_movimiento_fondo"))
        v_fk_id_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub
    ''' <summary>
    ''' When no link exists for the cheque, returns False and leaves the fields as they were.
    ''' Otherwise returns True and copies the current row into the fields. Here the connection is
    ''' closed only after the fields are read.
    ''' </summary>
    Public Function getCheque_Propio_en_MovimientoFondo_x_idChequePropio(ByVal idChequePropio As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cpmf.id_cheque_propio_en_movimiento_fondo, "
        query += "cpmf.fk_id_movimiento_fondo, "
        query += "cpmf.fk_id_caja, "
        query += "cpmf.fk_id_cheque_propio "
        query += "FROM Cheques_Propios_en_movimientos_fondos AS cpmf "
        query += "WHERE cpmf.fk_id_cheque_propio = " & idChequePropio & " "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            getCheque_Propio_en_MovimientoFondo_x_idChequePropio = False
        Else
            getCheque_Propio_en_MovimientoFondo_x_idChequePropio = True
            v_id_cheque_propio_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio_en_movimiento_fondo"))
            v_fk_id_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque_propio"))
            v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
            v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
        End If
        conPostgreSQL.closeConection()
    End Function
    Public Function getfk_id_cheque_propio() As Long
        getfk_id_cheque_propio = CLng(v_fk_id_cheque_propio)
    End Function
    Public Function getid_cheque_propio_en_movimiento_fondo() As Long
        getid_cheque_propio_en_movimiento_fondo = CLng(v_id_cheque_propio_en_movimiento_fondo)
    End Function
    Public Function getfk_id_movimiento_fondo() As Long
        getfk_id_movimiento_fondo = CLng(v_fk_id_movimiento_fondo)
    End Function

    ''' <summary>
    ''' Removes every link row for the given movement, whatever cheque or cash box it holds.
    ''' </summary>
    Public Function eliminarCheque_Propio_en_MovimientoFondo_x_idMovimientoFondo(ByVal fk_id_movimiento_fondo As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Cheques_Propios_en_movimientos_fondos "
        query += "WHERE (fk_id_movimiento_fondo = " & fk_id_movimiento_fondo & ") "

        eliminarCheque_Propio_en_MovimientoFondo_x_idMovimientoFondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes by cheque id, not by row id: every link row pointing at the given own cheque is
    ''' removed.
    ''' </summary>
    Public Function eliminarCheque_Propio_en_MovimientoFondo(ByVal fk_id_cheque_propio As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Cheques_Propios_en_movimientos_fondos "
        query += "WHERE (fk_id_cheque_propio = " & fk_id_cheque_propio & ") "

        eliminarCheque_Propio_en_MovimientoFondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
