' Keeps the rows in Movimientos_Cuenta_Bancaria_en_Recibos that link a bank-account movement to a
' receipt and a cash box. Values passed to the setters are held as strings and converted with CLng
' when guardar builds its INSERT. getMovimiento and existeMCB_en_Recibo fill the same fields from
' a query so the getters can read them back. Each database method opens its own conPostgreSQL
' connection, runs one statement and closes it, so calls do not depend on an earlier call's
' connection.
Imports System
Imports ClasesConexionGestionIntegral
Public Class clsMovimiento_Cuenta_Bancaria_en_Recibo 'ok
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' Ids are held as strings and the Long getters convert them implicitly, so reading one while
    ''' it is still empty throws InvalidCastException.
    ''' </summary>
    Private v_id_movimiento_cuenta_bancaria_en_recibo As String
    Private v_fk_id_recibo As String
    Private v_fk_id_movimiento_cuenta_bancaria As String
    Private v_fk_id_caja As String
    ''' <summary>
    ''' The cash box description, receipt date and detail text are filled only by
    ''' existeMCB_en_Recibo, and nuevoMovimiento_Cuenta_Bancaria_en_Recibo does not reset them.
    ''' </summary>
    Private v_des_caja As String
    Private v_fecha As String
    Private v_detalle As String
    ''' <summary>
    ''' Clears the four id fields. The three foreign keys must be set again before guardar, because
    ''' CLng of an empty string throws.
    ''' </summary>
    Public Sub nuevoMovimiento_Cuenta_Bancaria_en_Recibo() 'ok
        v_id_movimiento_cuenta_bancaria_en_recibo = ""
        v_fk_id_movimiento_cuenta_bancaria = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub
    ''' <summary>
    ''' Inserts one link row from the stored foreign keys and returns the insercion result. The id
    ''' column is not listed in the INSERT, and v_id_movimiento_cuenta_bancaria_en_recibo is left
    ''' unchanged.
    ''' </summary>
    Public Function guardarMovimiento_Cuenta_Bancaria_en_Recibo() As Boolean    'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Movimientos_Cuenta_Bancaria_en_Recibos "
        query &= "(fk_id_recibo, "
        query &= "fk_id_caja, "
        query &= "fk_id_movimiento_cuenta_bancaria) "
        query &= "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query &= CLng(v_fk_id_caja) & ", "
        query &= CLng(v_fk_id_movimiento_cuenta_bancaria) & ") "
        Dim Estado As Boolean
        Estado = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return Estado
    End Function
    ''' <summary>
    ''' Moves a single link, chosen by its own id, to another cash box. actualizarCaja_x_IDRecibo
    ''' does the same for every link of a receipt.
    ''' </summary>
    Public Function actualizarCaja(ByVal idMov As Long, ByVal idCaja As Long) As Boolean 'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Movimientos_Cuenta_Bancaria_en_Recibos "
        query &= "SET fk_id_caja = " & idCaja & " "
        query &= "WHERE (id_movimiento_cuenta_bancaria_en_recibo = " & idMov & ")"
        Dim Estado As Boolean
        Estado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return Estado
    End Function
    ''' <summary>
    ''' Sets the cash box on all link rows of the receipt, so a receipt with two bank movements has
    ''' both rows changed by one call.
    ''' </summary>
    Public Function actualizarCaja_x_IDRecibo(ByVal idRecibo As Long, ByVal IDcaja As Long) As Boolean 'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Movimientos_Cuenta_Bancaria_en_Recibos "
        query &= "SET fk_id_caja = " & IDcaja & " "
        query &= "WHERE (fk_id_recibo = " & idRecibo & ")"
        Dim Estado As Boolean
        Estado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return Estado
    End Function

    Public Function getMensajedeError() As String       'ok
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()      'ok
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_movimiento_cuenta_bancaria(ByVal fk_id_movimiento_cuenta_bancaria As String)   'ok
        v_fk_id_movimiento_cuenta_bancaria = fk_id_movimiento_cuenta_bancaria
    End Sub
    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)    'ok
        v_fk_id_recibo = fk_id_recibo
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String) 'ok
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Function getfk_id_caja() As Long 'ok
        Return v_fk_id_caja
    End Function
    ''' <summary>
    ''' Loads one link by its id. The fields are read after closeConection, so this relies on
    ''' conPostgreSQL still holding the fetched result once the connection is closed.
    ''' </summary>
    Public Sub getMovimiento_Cuenta_Bancaria_en_Recibo(ByVal id_movimiento_cuenta_bancaria_en_recibo As Long)        'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbr.id_movimiento_cuenta_bancaria_en_recibo, "
        query &= "mcbr.fk_id_recibo, "
        query &= "mcbr.fk_id_caja, "
        query &= "mcbr.fk_id_movimiento_cuenta_bancaria "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr "
        query &= "WHERE mcbr.id_movimiento_cuenta_bancaria_en_recibo = " & id_movimiento_cuenta_bancaria_en_recibo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The id goes through obtenerNumeroNoNulo, while the foreign keys go through
        ' obtenerValorNoNulo. All of them land in String fields.
        v_id_movimiento_cuenta_bancaria_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_movimiento_cuenta_bancaria_en_recibo"))
        v_fk_id_movimiento_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_movimiento_cuenta_bancaria"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    Public Function getfk_id_movimiento_cuenta_bancaria() As Long       'ok
        Return v_fk_id_movimiento_cuenta_bancaria
    End Function
    Public Function getid_movimiento_cuenta_bancaria_en_recibo() As Long    'ok
        Return v_id_movimiento_cuenta_bancaria_en_recibo
    End Function
    Public Function getfk_id_recibo() As Long       'ok
        Return v_fk_id_recibo
    End Function

    ''' <summary>
    ''' Deletes every link of the receipt, whatever movement or cash box it points to.
    ''' </summary>
    Public Function eliminarMovimiento_Cuenta_Bancaria_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean    'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos "
        query &= "WHERE (fk_id_recibo = " & fk_id_recibo & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return estado
    End Function

    ''' <summary>
    ''' The parameter is the bank movement id, not the link id, so all links of that movement are
    ''' removed in one call.
    ''' </summary>
    Public Function eliminarMovimiento_Cuenta_Bancaria_en_Recibo(ByVal fk_id_movimiento_cuenta_bancaria As Long) As Boolean    'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos "
        query &= "WHERE (fk_id_movimiento_cuenta_bancaria = " & fk_id_movimiento_cuenta_bancaria & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

        Return estado
    End Function

    ''' <summary>
    ''' Returns True when the movement is linked to a receipt and stores the receipt id, cash box
    ''' description, date and detail for the getters. On False those fields keep their previous
    ''' values.
    ''' </summary>
    Public Function existeMCB_en_Recibo(ByVal idMCB As Long) As Boolean 'ok
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT mcbr.id_movimiento_cuenta_bancaria_en_recibo, "
        query &= "mcbr.fk_id_recibo, "
        query &= "mcbr.fk_id_caja, "
        query &= "mcbr.fk_id_movimiento_cuenta_bancaria, "
        query &= "r.fec_recibo AS ""Fecha"", "
        query &= "tr.des_tipo_recibo "
        query &= "|| ' ' || "
        ' Detail example: receipt type T, branch 3, number 125 and client C give "T 0003-00000125
        ' | C", with the branch padded to 4 digits and the number padded to 8.
        query &= "(((repeat('0', 4 - length(text(r.nro_suc_recibo))) || r.nro_suc_recibo) "
        query &= "|| '-') || "
        query &= "repeat('0', 8 - length(text(r.nro_recibo)))) || r.nro_recibo "
        query &= "|| ' | '  ||  cl.raz_soc_cliente AS ""Detalle"", "
        query &= "c.des_caja AS ""Caja"" "
        ' These are inner joins through receipt, client, cash box and receipt type. A link whose
        ' receipt, client, box or type row does not match yields no row, and the function then
        ' returns False.
        query &= "FROM Movimientos_Cuenta_Bancaria_en_Recibos AS mcbr, "
        query &= "Clientes AS cl, "
        query &= "cajas AS c, "
        query &= "Tipos_Recibos AS tr, "
        query &= "Recibos AS r "
        query &= "WHERE mcbr.fk_id_movimiento_cuenta_bancaria = " & idMCB & " "
        query &= "AND mcbr.fk_id_recibo = r.id_recibo "
        query &= "AND mcbr.fk_id_caja = c.id_caja "
        query &= "AND r.fk_id_tipo_recibo = tr.id_tipo_recibo "
        query &= "AND r.fk_id_cliente = cl.id_cliente "
        conPostgreSQL.consultas(query)

        Dim estado As Boolean
        If conPostgreSQL.estaVacio() Then
            estado = False
        Else
            ' Only these four fields are copied. The link id and the movement id fields stay as
            ' they were.
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Caja"))
            v_fecha = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Fecha"))
            v_detalle = util.obtenerValorNoNulo(conPostgreSQL.getCampo("Detalle"))
            estado = True
        End If

        conPostgreSQL.closeConection()
        Return estado
    End Function

    Public Function getfecha() As String
        Return v_fecha
    End Function
    Public Function getdes_caja() As String
        Return v_des_caja
    End Function
    Public Function getdetalle() As String
        Return v_detalle
    End Function
End Class
