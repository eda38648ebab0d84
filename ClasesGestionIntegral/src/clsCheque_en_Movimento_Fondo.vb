' Stores, finds, moves and deletes the rows of Cheques_en_movimientos_fondos, each of which ties a
' cheque to a funds movement and a cash box. The three foreign keys are kept as text and are
' filled either by the setters or by one of the lookup methods. guardarCheque_en_MovimientoFondo
' then writes them, and the Long getters read them back. Every database method assigns a new
' clsConectarPostgreSQL to conPostgreSQL, opens it, runs one SQL statement and closes it again.
' The lookups by cheque join movimientos_fondos so that they can choose the incoming or the
' outgoing movement.
Imports ClasesConexionGestionIntegral

Public Class clsCheque_en_Movimento_Fondo

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Values are held as strings and only converted with CLng when a getter or the insert uses
    ''' them. An empty or non-numeric value therefore raises InvalidCastException at that point
    ''' rather than when it is set.
    ''' </summary>
    Private v_id_cheque_en_movimiento_fondo As String
    Private v_fk_id_movimiento_fondo As String
    Private v_fk_id_cheque As String
    Private v_fk_id_caja As String

    ''' <summary>
    ''' After this reset, guardarCheque_en_MovimientoFondo and every CLng getter throw until the
    ''' matching setter or a successful lookup fills the field again.
    ''' </summary>
    Public Sub nuevoCheque_en_movimiento_fondo()
        v_id_cheque_en_movimiento_fondo = ""
        v_fk_id_cheque = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' Needs all three setters called with numeric text first. Each value passes through CLng, so a
    ''' string such as "42" goes into the SQL as the bare number 42, while "" or "abc" throws before
    ''' insercion is reached. The row id is left out of the column list.
    ''' </summary>
    Public Function guardarCheque_en_MovimientoFondo() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Cheques_en_movimientos_fondos "
        query += "(fk_id_movimiento_fondo, "

        query += "fk_id_caja, "

        query += "fk_id_cheque) "
        query += "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "

        query += "" & CLng(v_fk_id_caja) & ", "

        query += "" & CLng(v_fk_id_cheque) & ") "

        ' The Boolean comes straight from insercion and is what callers use to tell whether the
        ' row was written.
        guardarCheque_en_MovimientoFondo = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' MensajedeError is only ever cleared in this class, so this returns Nothing until
    ''' limpiarMensajedeError has been called and an empty string afterwards.
    ''' </summary>
    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    Public Sub setfk_id_cheque(ByVal fk_id_cheque As String)
        v_fk_id_cheque = fk_id_cheque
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
    ''' No emptiness check is made, so the fields are overwritten with whatever getCampo yields even
    ''' when no row has that id.
    ''' </summary>
    Public Sub getCheque_en_movimiento_fondo(id_cheque_en_movimiento_fondo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cmf.id_cheque_en_movimiento_fondo, "
        query += "cmf.fk_id_movimiento_fondo, "
        query += "cmf.fk_id_caja, "
        query += "cmf.fk_id_cheque "
        query += "FROM Cheques_en_movimientos_fondos AS cmf "
        query += "WHERE cmf.id_cheque_en_movimiento_fondo = " & id_cheque_en_movimiento_fondo & " "
        conPostgreSQL.consultas(query)

        ' The fields are read after closeConection, from the same connection object that ran the
        ' query.
        conPostgreSQL.closeConection()

        ' The id goes through obtenerNumeroNoNulo, while the foreign keys go through
        ' obtenerValorNoNulo.
        v_id_cheque_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_movimiento_fondo"))
        v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ''' <summary>
    ''' Joins each link to its funds movement and keeps only movements with es_ingreso true,
    ''' returning True when a row is found. On an empty result it returns False and leaves every
    ''' field as it was, so callers should test the result before using the getters.
    ''' </summary>
    Public Function getCheque_en_MovimientoFondo_x_idCheque_INGRESO(idCheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cmf.id_cheque_en_movimiento_fondo, "
        query += "cmf.fk_id_movimiento_fondo, "
        query += "cmf.fk_id_caja, "
        query += "cmf.fk_id_cheque "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "movimientos_fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND cmf.fk_id_cheque = " & idCheque & " "
        query += "AND mf.es_ingreso = True "
        conPostgreSQL.consultas(query)

        ' This test comes before getCampo so that a missing row does not overwrite the fields
        ' loaded earlier.
        If conPostgreSQL.estaVacio() Then
            getCheque_en_MovimientoFondo_x_idCheque_INGRESO = False
        Else
            getCheque_en_MovimientoFondo_x_idCheque_INGRESO = True

            v_id_cheque_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_movimiento_fondo"))
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
            v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Has the same shape as the INGRESO lookup and differs only in filtering on es_egreso. A
    ''' cheque linked to both an incoming and an outgoing movement is therefore found by one method
    ''' or the other, depending on which direction is asked for.
    ''' </summary>
    Public Function getCheque_en_MovimientoFondo_x_idCheque_EGRESO(idCheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cmf.id_cheque_en_movimiento_fondo, "
        query += "cmf.fk_id_movimiento_fondo, "
        query += "cmf.fk_id_caja, "
        query += "cmf.fk_id_cheque "
        query += "FROM Cheques_en_movimientos_fondos AS cmf, "
        query += "movimientos_fondos AS mf "
        query += "WHERE cmf.fk_id_movimiento_fondo = mf.id_movimiento_fondo "
        query += "AND cmf.fk_id_cheque = " & idCheque & " "
        query += "AND mf.es_egreso = True "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            getCheque_en_MovimientoFondo_x_idCheque_EGRESO = False
        Else
            getCheque_en_MovimientoFondo_x_idCheque_EGRESO = True

            v_id_cheque_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_en_movimiento_fondo"))
            v_fk_id_cheque = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cheque"))
            v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
            v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

        End If

        conPostgreSQL.closeConection()

    End Function

    Public Function getfk_id_cheque() As Long
        getfk_id_cheque = CLng(v_fk_id_cheque)
    End Function

    Public Function getid_cheque_en_movimiento_fondo() As Long
        getid_cheque_en_movimiento_fondo = CLng(v_id_cheque_en_movimiento_fondo)
    End Function

    Public Function getfk_id_movimiento_fondo() As Long
        getfk_id_movimiento_fondo = CLng(v_fk_id_movimiento_fondo)
    End Function

    ''' <summary>
    ''' Removes every link that belongs to the given funds movement, whichever cheques and cash
    ''' boxes those links name.
    ''' </summary>
    Public Function eliminarCheque_en_MovimientoFondo_x_idMovimientoFondo(fk_id_movimiento_fondo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Cheques_en_movimientos_fondos "
        query += "WHERE (fk_id_movimiento_fondo = " & fk_id_movimiento_fondo & ") "

        eliminarCheque_en_MovimientoFondo_x_idMovimientoFondo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Filters on the cheque, so every link of that cheque goes, both those of incoming movements
    ''' and those of outgoing ones.
    ''' </summary>
    Public Function eliminarCheque_en_MovimientoFondo(fk_id_cheque As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query += "FROM Cheques_en_movimientos_fondos "
        query += "WHERE (fk_id_cheque = " & fk_id_cheque & ") "

        eliminarCheque_en_MovimientoFondo = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Moves every link of the cheque to idCaja, whatever movement each link belongs to, and
    ''' returns the result of actualizacion.
    ''' </summary>
    Public Function actualizarCaja(IDCheque As Long, idCaja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Cheques_en_movimientos_fondos "
        query += "SET fk_id_caja = " & idCaja & " "
        query += "WHERE (fk_id_cheque = " & IDCheque & ")"

        actualizarCaja = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

End Class
