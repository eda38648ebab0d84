' Manages rows of Comprobantes_Retenciones_en_Recibos, each of which ties a retention voucher to a
' receipt and a caja. A link is built by calling nuevoComprobante_Retencion_en_Recibo, then the
' three setters, then guardarComprobante_Retencion_en_Recibo; it can also be loaded by its own id.
' The delete and update methods act on every link of a given receipt or voucher at once, not on
' one link. Each database call assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it,
' runs one statement and closes it.
Imports ClasesConexionGestionIntegral

Public Class clsComprobante_Retencion_en_Recibo

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String

    Private v_id_comprobante_retencion_en_recibo As String
    Private v_fk_id_recibo As String
    Private v_fk_id_comprobante_retencion As String
    Private v_fk_id_caja As String

    ''' <summary>
    ''' Clears all ids to empty text; guardar and the typed getters throw through CLng until the
    ''' setters or a load fill them.
    ''' </summary>
    Public Sub nuevoComprobante_Retencion_en_Recibo()
        v_id_comprobante_retencion_en_recibo = ""
        v_fk_id_comprobante_retencion = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' Inserts one link from the three foreign key fields and returns the result of insercion; the
    ''' link's own id is left to the database.
    ''' </summary>
    Public Function guardarComprobante_Retencion_en_Recibo() As Boolean
        Dim Res As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "INSERT INTO Comprobantes_Retenciones_en_Recibos "
        query = query & "(fk_id_recibo, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_comprobante_retencion) "
        query = query & "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        query = query & CLng(v_fk_id_comprobante_retencion) & ") "
        Res = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

        Return Res
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_comprobante_retencion(fk_id_comprobante_retencion As String)
        v_fk_id_comprobante_retencion = fk_id_comprobante_retencion
    End Sub
    Public Sub setfk_id_recibo(fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub
    Public Sub setfk_id_caja(fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Function getfk_id_caja() As Long
        Return CLng(v_fk_id_caja)
    End Function
    ''' <summary>
    ''' Loads one link by its id; the fields are read from conPostgreSQL after the connection is
    ''' closed.
    ''' </summary>
    Public Sub getComprobante_Retencion_en_Recibo(id_comprobante_retencion_en_recibo As Long)
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT crr.id_comprobante_retencion_en_recibo, "
        query = query & "crr.fk_id_recibo, "
        query = query & "crr.fk_id_caja, "
        query = query & "crr.fk_id_comprobante_retencion "
        query = query & "FROM Comprobantes_Retenciones_en_Recibos AS crr "
        query = query & "WHERE crr.id_comprobante_retencion_en_recibo = " & CStr(id_comprobante_retencion_en_recibo) & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_comprobante_retencion_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_retencion_en_recibo"))
        v_fk_id_comprobante_retencion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_retencion"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    Public Function getfk_id_comprobante_retencion() As Long
        Return CLng(v_fk_id_comprobante_retencion)
    End Function
    Public Function getid_comprobante_retencion_en_recibo() As Long
        Return CLng(v_id_comprobante_retencion_en_recibo)
    End Function
    Public Function getfk_id_recibo() As Long
        Return CLng(v_fk_id_recibo)
    End Function



    ''' <summary>
    ''' Deletes every link belonging to this receipt, however many vouchers it holds.
    ''' </summary>
    Public Function eliminarComprobante_Retencion_en_Recibo_x_idRecibo(fk_id_recibo As Long) As Boolean
        Dim Res As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Comprobantes_Retenciones_en_Recibos "
        query = query & "WHERE (fk_id_recibo = " & CStr(fk_id_recibo) & ") "
        Res = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return Res
    End Function

    ''' <summary>
    ''' Despite the general name, the parameter is a voucher id, and every link of that voucher is
    ''' deleted, whichever receipt it is on.
    ''' </summary>
    Public Function eliminarComprobante_Retencion_en_Recibo(fk_id_comprobante_retencion As Long) As Boolean
        Dim Res As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Comprobantes_Retenciones_en_Recibos "
        query = query & "WHERE (fk_id_comprobante_retencion = " & CStr(fk_id_comprobante_retencion) & ") "
        Res = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return Res
    End Function

    ''' <summary>
    ''' Moves every link of the receipt to the given caja in one statement and returns the result of
    ''' actualizacion.
    ''' </summary>
    Public Function actualizarCaja_x_IDRecibo(idRecibo As Long, IDcaja As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "UPDATE Comprobantes_Retenciones_en_Recibos "
        query = query & "SET fk_id_caja = " & CStr(IDcaja) & " "
        query = query & "WHERE (fk_id_recibo = " & CStr(idRecibo) & ")"
        actualizarCaja_x_IDRecibo = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reports whether this voucher is linked to any receipt, and on a match also stores the
    ''' receipt id in v_fk_id_recibo as a side effect, so getfk_id_recibo can be called afterwards
    ''' to find which receipt it is.
    ''' </summary>
    Public Function existeComprobanteRetencion_en_Recibo(idCR As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Comprobantes_Retenciones_en_Recibos "
        query = query & "WHERE (fk_id_comprobante_retencion = " & idCR & ") "
        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeComprobanteRetencion_en_Recibo = False
        Else
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            existeComprobanteRetencion_en_Recibo = True
        End If

        conPostgreSQL.closeConection()

    End Function


End Class
