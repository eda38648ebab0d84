' Stores one row tying a credit-card movement to a receipt and a fk_id_caja, and reads or writes
' it in Movimientos_Tarjeta_Credito_en_Recibos. The setters fill the three foreign keys before
' guardar builds an INSERT. The lookup by row id copies the stored values back into the string
' fields, and the getters hand them out as Long. Other methods reassign fk_id_caja for one row or
' for a whole receipt, and delete rows by receipt or by card movement. existenCuponNoListoEnRecibo
' joins to Movimientos_Tarjeta_Credito to look at movement state. Every database method opens and
' closes its own new conPostgreSQL.
Imports ClasesConexionGestionIntegral

Public Class clsMovimiento_Tarjeta_Credito_en_Recibo

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String


    ''' <summary>
    ''' The values are kept as strings, but the getters below return Long through implicit
    ''' conversion. Right after nuevoMovimiento_Tarjeta_Credito_en_Recibo an empty field makes a
    ''' getter throw InvalidCastException.
    ''' </summary>
    Private v_id_movimiento_tarjeta_credito_en_recibo As String
    Private v_fk_id_recibo As String
    Private v_fk_id_movimiento_tarjeta_credito As String
    Private v_fk_id_caja As String

    ''' <summary>
    ''' Clears all four fields. The three setters must be called before guardar, because CLng("")
    ''' throws.
    ''' </summary>
    Public Sub nuevoMovimiento_Tarjeta_Credito_en_Recibo()
        v_id_movimiento_tarjeta_credito_en_recibo = ""
        v_fk_id_movimiento_tarjeta_credito = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The column list and the VALUES list follow the same order: receipt, caja, movement. For
    ''' example, "7", "2" and "90" become VALUES (7, 2, 90). The row id is left out of the INSERT.
    ''' </summary>
    Public Function guardarMovimiento_Tarjeta_Credito_en_Recibo() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Movimientos_Tarjeta_Credito_en_Recibos "
        query = query & "(fk_id_recibo, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_movimiento_tarjeta_credito) "
        query = query & "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_movimiento_tarjeta_credito) & ") "
        guardarMovimiento_Tarjeta_Credito_en_Recibo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Moves a single row, chosen by its own id, to another caja. Rows sharing its receipt are not
    ''' touched. The method returns the result of actualizacion.
    ''' </summary>
    Public Function actualizarCaja(ByVal idMov As Long, ByVal idCaja As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Movimientos_Tarjeta_Credito_en_Recibos "
        query = query & "SET fk_id_caja = " & idCaja & " "
        query = query & "WHERE (id_movimiento_tarjeta_credito_en_recibo = " & idMov & ")"

        actualizarCaja = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_movimiento_tarjeta_credito(ByVal fk_id_movimiento_tarjeta_credito As String)
        v_fk_id_movimiento_tarjeta_credito = fk_id_movimiento_tarjeta_credito
    End Sub

    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    ''' <summary>
    ''' Reads by row id with no estaVacio check, and fills the fields after the connection is
    ''' closed, from the result held by conPostgreSQL.
    ''' </summary>
    Public Sub getMovimiento_Tarjeta_Credito_en_Recibo(ByVal id_movimiento_tarjeta_credito_en_recibo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtcr.id_movimiento_tarjeta_credito_en_recibo, "
        query = query & "mtcr.fk_id_recibo, "
        query = query & "mtcr.fk_id_caja, "
        query = query & "mtcr.fk_id_movimiento_tarjeta_credito "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr "
        query = query & "WHERE mtcr.id_movimiento_tarjeta_credito_en_recibo = " & id_movimiento_tarjeta_credito_en_recibo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_movimiento_tarjeta_credito_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_tarjeta_credito_en_recibo"))
        v_fk_id_movimiento_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_tarjeta_credito"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    ''' <summary>
    ''' Returns True when at least one card movement linked to the receipt has an
    ''' estado_movimiento_tarjeta_credito other than 'Listo'. Under SQL three-valued logic a NULL
    ''' estado fails the &lt;&gt; test, so such a movement is not counted. For example, a receipt
    ''' with one 'Listo' movement and one movement in any other state yields a row, so the result is
    ''' True.
    ''' </summary>
    Public Function existenCuponNoListoEnRecibo(ByVal idRecibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtcr.id_movimiento_tarjeta_credito_en_recibo, "
        query = query & "mtcr.fk_id_recibo, "
        query = query & "mtcr.fk_id_caja, "
        query = query & "mtcr.fk_id_movimiento_tarjeta_credito "
        ' The join is written as a comma join with its condition in the WHERE clause. Only links
        ' whose movement exists in Movimientos_Tarjeta_Credito can match.
        query = query & "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr, "
        query = query & "Movimientos_Tarjeta_Credito AS mtc "
        query = query & "WHERE mtcr.fk_id_movimiento_tarjeta_credito = mtc.id_movimiento_tarjeta_credito "
        query = query & "AND mtcr.fk_id_recibo = " & idRecibo & " "
        query = query & "AND mtc.estado_movimiento_tarjeta_credito <> 'Listo' "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existenCuponNoListoEnRecibo = False
        Else
            existenCuponNoListoEnRecibo = True
        End If

        conPostgreSQL.closeConection()
    End Function

    Public Function getfk_id_movimiento_tarjeta_credito() As Long
        getfk_id_movimiento_tarjeta_credito = v_fk_id_movimiento_tarjeta_credito
    End Function

    Public Function getid_movimiento_tarjeta_credito_en_recibo() As Long
        getid_movimiento_tarjeta_credito_en_recibo = v_id_movimiento_tarjeta_credito_en_recibo
    End Function

    Public Function getfk_id_recibo() As Long
        getfk_id_recibo = v_fk_id_recibo
    End Function

    Public Function getfk_id_caja() As Long
        getfk_id_caja = v_fk_id_caja
    End Function

    ''' <summary>
    ''' Unlike actualizarCaja, this changes fk_id_caja on every row of the receipt.
    ''' </summary>
    Public Function actualizarCaja_x_IDRecibo(ByVal idRecibo As Long, ByVal IDcaja As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Movimientos_Tarjeta_Credito_en_Recibos "
        query = query & "SET fk_id_caja = " & IDcaja & " "
        query = query & "WHERE (fk_id_recibo = " & idRecibo & ")"

        actualizarCaja_x_IDRecibo = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Removes all card-movement links of the receipt in one statement.
    ''' </summary>
    Public Function eliminarMovimiento_Tarjeta_Credito_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_Recibos "
        query = query & "WHERE (fk_id_recibo = " & fk_id_recibo & ") "

        eliminarMovimiento_Tarjeta_Credito_en_Recibo_x_idRecibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Filters on the card movement, not on the row id, so the movement's links are removed from
    ''' every receipt.
    ''' </summary>
    Public Function eliminarMovimiento_Tarjeta_Credito_en_Recibo(ByVal fk_id_movimiento_tarjeta_credito As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_Recibos "
        query = query & "WHERE (fk_id_movimiento_tarjeta_credito = " & fk_id_movimiento_tarjeta_credito & ") "
        eliminarMovimiento_Tarjeta_Credito_en_Recibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the movement id from the current row of the receipt's links, or 0 when the receipt
    ''' has none. The alias is double-quoted so that PostgreSQL keeps the uppercase name that
    ''' getCampo("ID") asks for, because unquoted aliases are folded to lower case.
    ''' </summary>
    Public Function getIDMovimientoTarjetaCredito(IDRecibo As Long) As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT mtcr.fk_id_movimiento_tarjeta_credito AS ""ID"" "
        query = query & "FROM Movimientos_Tarjeta_Credito_en_Recibos AS mtcr "
        query = query & "WHERE mtcr.fk_id_recibo = " & IDRecibo & " "
        conPostgreSQL.consultas(query)
        If Not conPostgreSQL.estaVacio Then
            getIDMovimientoTarjetaCredito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("ID"))
        Else
            getIDMovimientoTarjetaCredito = 0
        End If

        conPostgreSQL.closeConection()
    End Function

End Class
