''' <summary>
''' Holds one link between a fondo movement, a caja and an other payment method as string fields,
''' filled through the set methods and then stored with
''' guardarOtro_Medio_de_Pago_en_MovimientoFondo, or loaded by id with
''' getOtro_Medio_de_Pago_en_MovimientoFondo. nuevoOtro_Medio_de_Pago_en_MovimientoFondo resets
''' every field to an empty string, and the getters and the save convert the strings with CLng, so
''' calling them while a field is still empty throws instead of giving 0. Both delete methods remove
''' every row sharing the given foreign key. Each database method puts a new connection in
''' conPostgreSQL and closes it before returning.
''' </summary>
Public Class clsOtro_Medio_De_Pago_en_Movimiento_Fondo

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' The fields are strings so they can stay empty between the reset and the setters.
    ''' </summary>
    Private v_id_otro_medio_de_pago_en_movimiento_fondo As String
    Private v_fk_id_movimiento_fondo As String
    Private v_fk_id_otro_medio_de_pago As String
    Private v_fk_id_caja As String

    Public Sub nuevoOtro_Medio_de_Pago_en_MovimientoFondo()

        v_id_otro_medio_de_pago_en_movimiento_fondo = ""
        v_fk_id_otro_medio_de_pago = ""
        v_fk_id_movimiento_fondo = ""
        v_fk_id_caja = ""

    End Sub

    ''' <summary>
    ''' The row id is not part of the INSERT; only the three foreign keys are written, each through
    ''' CLng, so an empty or non-numeric field throws before the query runs. The Boolean is whatever
    ''' conPostgreSQL.insercion returns.
    ''' </summary>
    Public Function guardarOtro_Medio_de_Pago_en_MovimientoFondo() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Otro_Medio_de_Pago_en_movimientos_fondos "
        query &= "(fk_id_movimiento_fondo, "
        query &= "fk_id_caja, "
        query &= "fk_id_otro_medio_de_pago) "
        query = query & "VALUES (" & CLng(v_fk_id_movimiento_fondo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_otro_medio_de_pago) & ") "

        guardarOtro_Medio_de_Pago_en_MovimientoFondo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_otro_medio_de_pago(ByVal fk_id_otro_medio_de_pago As String)
        v_fk_id_otro_medio_de_pago = fk_id_otro_medio_de_pago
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
    ''' Loads one row by its own id into the fields; the values are read from conPostgreSQL after
    ''' closeConection.
    ''' </summary>
    Public Sub getOtro_Medio_de_Pago_en_MovimientoFondo(ByVal id_otro_medio_de_pago_en_movimiento_fondo As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ompmf.id_otro_medio_de_pago_en_movimiento_fondo, "
        query &= "ompmf.fk_id_movimiento_fondo, "
        query &= "ompmf.fk_id_caja, "
        query &= "ompmf.fk_id_otro_medio_de_pago "
        query &= "FROM Otro_Medio_de_Pago_en_movimientos_fondos AS ompmf "
        query = query & "WHERE ompmf.id_otro_medio_de_pago_en_movimiento_fondo = " & id_otro_medio_de_pago_en_movimiento_fondo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The id goes through obtenerNumeroNoNulo and the foreign keys through obtenerValorNoNulo,
        ' and all four are stored back as strings.
        v_id_otro_medio_de_pago_en_movimiento_fondo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_otro_medio_de_pago_en_movimiento_fondo"))
        v_fk_id_otro_medio_de_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_otro_medio_de_pago"))
        v_fk_id_movimiento_fondo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_fondo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub


    Public Function getfk_id_otro_medio_de_pago() As Long
        getfk_id_otro_medio_de_pago = CLng(v_fk_id_otro_medio_de_pago)
    End Function
    Public Function getid_otro_medio_de_pago_en_movimiento_fondo() As Long
        getid_otro_medio_de_pago_en_movimiento_fondo = CLng(v_id_otro_medio_de_pago_en_movimiento_fondo)
    End Function

    Public Function getfk_id_movimiento_fondo() As Long
        getfk_id_movimiento_fondo = CLng(v_fk_id_movimiento_fondo)
    End Function


    ''' <summary>
    ''' Deletes by payment method id, not by this row's id, so every link to that payment method
    ''' goes at once.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago_en_MovimientoFondo(ByVal fk_id_otro_medio_de_pago As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Otro_Medio_de_Pago_en_movimientos_fondos "
        query = query & "WHERE (fk_id_otro_medio_de_pago = " & fk_id_otro_medio_de_pago & ") "

        eliminarOtro_Medio_de_Pago_en_MovimientoFondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes every other payment method link of one fondo movement in a single statement.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago_en_MovimientoFondo_x_idMovimientoFondo(ByVal fk_id_movimiento_fondo As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Otro_Medio_de_Pago_en_movimientos_fondos "
        query = query & "WHERE (fk_id_movimiento_fondo = " & fk_id_movimiento_fondo & ") "

        eliminarOtro_Medio_de_Pago_en_MovimientoFondo_x_idMovimientoFondo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
