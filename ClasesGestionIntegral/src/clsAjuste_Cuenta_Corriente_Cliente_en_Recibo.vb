' Keeps one row of ajustes_cuenta_corriente_clientes_en_recibos, which links a recibo, a caja and
' a comprobante de venta, in string fields, and moves it to and from PostgreSQL. Callers fill the
' three keys through the setters and call guardar to insert. Alternatively they call
' getAjusteCuentaCorrienteClientes_en_Recibo or existeAjusteCuentaCorrienteClientes_en_Recibo to
' load values, which the Long getters then convert. Every database method puts a new
' clsConectarPostgreSQL into conPostgreSQL, which is not a field of this class, and opens and
' closes it around one statement built by string concatenation.
Imports ClasesConexionGestionIntegral

Public Class clsAjuste_Cuenta_Corriente_Cliente_en_Recibo

    Private util As New clsUtilidades

    Private MensajedeError As String
    Private query As String
    ''' <summary>
    ''' Ids are held as text, so an empty string means unset; each Long getter converts with CLng
    ''' and raises an exception while the text is empty or not numeric.
    ''' </summary>
    Dim v_id_ajuste_cuenta_corriente_cliente_en_recibo As String
    Dim v_fk_id_recibo As String
    Dim v_fk_id_comprobante_venta As String
    Dim v_fk_id_caja As String


    ' ################################################################
    'Inicializar Variables a nuevoAjusteCuentaCorrienteClientes_en_Recibo()
    ' ################################################################    
    Public Sub nuevoAjusteCuentaCorrienteClientes_en_Recibo()
        ' Resetting to empty stops a reused instance from carrying keys from an earlier load, but
        ' guardar then needs all three setters called with numeric text first.
        v_id_ajuste_cuenta_corriente_cliente_en_recibo = ""
        v_fk_id_comprobante_venta = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ' ################################################################
    'guardarAjusteCuentaCorrienteClientes_en_Recibo
    ' ################################################################    
    Public Function guardarAjusteCuentaCorrienteClientes_en_Recibo() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO ajustes_cuenta_corriente_clientes_en_recibos "
        query = query + "(fk_id_recibo, "
        query = query + "fk_id_caja, "
        query = query + "fk_id_comprobante_venta) "
        ' CLng turns each text key into a number before it is written back as text, so only
        ' numeric values reach the SQL; for keys "7", "3" and "15" the tail reads VALUES (7, 3,
        ' 15). The id column is left out, so the database assigns it.
        query = query + "VALUES (" + CStr(CLng(v_fk_id_recibo)) + ", "
        query = query + CStr(CLng(v_fk_id_caja)) + ", "
        query = query + CStr(CLng(v_fk_id_comprobante_venta)) + ") "

        conPostgreSQL.openConection("")
        ' The new id is not read back here; the collection class offers MaximoValor for reading
        ' the highest id.
        guardarAjusteCuentaCorrienteClientes_en_Recibo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function


    ' ################################################################
    ' Obtine la descripcion del mensaje de error
    ' ################################################################
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function
    ' ################################################################

    ' ################################################################
    ' Limpiar Mensaje de Error
    ' ################################################################
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ' ################################################################

    'setfk_id_comprobante_venta
    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        v_fk_id_comprobante_venta = fk_id_comprobante_venta
    End Sub

    'setfk_id_recibo
    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    'setfk_id_caja
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    'getfk_id_caja
    Public Function getfk_id_caja() As Long
        getfk_id_caja = CLng(v_fk_id_caja)
    End Function

    ''' <summary>
    ''' Loads the row with the given id into all four fields, overwriting whatever an earlier load
    ''' or the setters left there.
    ''' </summary>
    Public Sub getAjusteCuentaCorrienteClientes_en_Recibo(ByVal id_ajuste_cuenta_corriente_cliente_en_recibo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT acccr.id_ajuste_cuenta_corriente_cliente_en_recibo, "
        query = query + "acccr.fk_id_recibo, "
        query = query + "acccr.fk_id_caja, "
        query = query + "acccr.fk_id_comprobante_venta "
        query = query + "FROM ajustes_cuenta_corriente_clientes_en_recibos AS acccr "
        query = query + "WHERE acccr.id_ajuste_cuenta_corriente_cliente_en_recibo = " + CStr(id_ajuste_cuenta_corriente_cliente_en_recibo) + " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' getCampo runs after closeConection, so the values come from the result that consultas
        ' left on the conPostgreSQL object, not from a live query.
        v_id_ajuste_cuenta_corriente_cliente_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_ajuste_cuenta_corriente_cliente_en_recibo"))
        v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    'getfk_id_comprobante_venta
    Public Function getfk_id_comprobante_venta() As Long
        getfk_id_comprobante_venta = CLng(v_fk_id_comprobante_venta)
    End Function

    'getid_ajuste_cuenta_corriente_cliente_en_recibo
    Public Function getid_ajuste_cuenta_corriente_cliente_en_recibo() As Long
        getid_ajuste_cuenta_corriente_cliente_en_recibo = CLng(v_id_ajuste_cuenta_corriente_cliente_en_recibo)
    End Function

    'getfk_id_recibo
    Public Function getfk_id_recibo() As Long
        getfk_id_recibo = CLng(v_fk_id_recibo)
    End Function

    'eliminarAjusteCuentaCorrienteClientes_en_Recibo_x_idRecibo
    Public Function eliminarAjusteCuentaCorrienteClientes_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean

        ' Removes every adjustment row of the recibo, however many match.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM ajustes_cuenta_corriente_clientes_en_recibos "
        query = query + "WHERE (fk_id_recibo = " + CStr(fk_id_recibo) + ") "

        eliminarAjusteCuentaCorrienteClientes_en_Recibo_x_idRecibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function


    'eliminarAjusteCuentaCorrienteClientes_en_Recibo
    Public Function eliminarAjusteCuentaCorrienteClientes_en_Recibo(ByVal fk_id_comprobante_venta As Long) As Boolean

        ' Deletes by comprobante de venta rather than by adjustment id, so all adjustments
        ' pointing at that comprobante go at once, whatever recibo they belong to.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query + "FROM ajustes_cuenta_corriente_clientes_en_recibos "
        query = query + "WHERE (fk_id_comprobante_venta = " + CStr(fk_id_comprobante_venta) + ") "

        eliminarAjusteCuentaCorrienteClientes_en_Recibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    'existeAjusteCuentaCorrienteClientes_en_Recibo
    Public Function existeAjusteCuentaCorrienteClientes_en_Recibo(ByVal idCV As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query + "FROM ajustes_cuenta_corriente_clientes_en_recibos "
        query = query + "WHERE (fk_id_comprobante_venta = " + CStr(idCV) + ") "
        conPostgreSQL.consultas(query)
        ' On a match only fk_id_recibo of the current row is copied, so a caller can call
        ' getfk_id_recibo after a True result; the other fields keep their earlier values, and
        ' when several rows match just that one row's recibo is kept.
        If conPostgreSQL.estaVacio() Then
            existeAjusteCuentaCorrienteClientes_en_Recibo = False
        Else
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            existeAjusteCuentaCorrienteClientes_en_Recibo = True
        End If
        conPostgreSQL.closeConection()

    End Function

End Class
