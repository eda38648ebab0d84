' Stores one row tying a sales comprobante to a receipt and a fk_id_caja, with an amount, in
' Notas_Creditos_Ventas_en_Recibos. The setters fill the fields and guardar builds an INSERT from
' them. Other methods load a row by its id, delete rows by receipt or by comprobante, reassign the
' caja of a whole receipt, or test whether a comprobante is already in a receipt. Each database
' method opens and closes its own new conPostgreSQL. The getters convert the string fields to Long
' implicitly.
Imports ClasesConexionGestionIntegral

Public Class clsNota_Credito_Venta_en_Recibo

    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String


    Private v_id_nota_credito_venta_en_recibo As String
    Private v_fk_id_recibo As String
    Private v_fk_id_comprobante_venta As String
    Private v_fk_id_caja As String
    ''' <summary>
    ''' The amount is written only by the setter and only used by guardar.
    ''' getNotaCreditoVenta_en_Recibo does not select it, so a lookup leaves the previous value in
    ''' place.
    ''' </summary>
    Private v_imp_comprobante_venta As String


    ''' <summary>
    ''' Blanks every field, including the amount. Each setter must be called before guardar, because
    ''' CLng("") and CDbl("") throw.
    ''' </summary>
    Public Sub nuevoNotaCreditoVenta_en_Recibo()
        v_imp_comprobante_venta = ""
        v_id_nota_credito_venta_en_recibo = ""
        v_fk_id_comprobante_venta = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The whole statement is built before the connection is opened, so a conversion failure is
    ''' raised before any connection exists.
    ''' </summary>
    Public Function guardarNotaCreditoVenta_en_Recibo() As Boolean
        query = "INSERT INTO Notas_Creditos_Ventas_en_Recibos "
        query = query & "(fk_id_recibo, "
        query = query & "fk_id_caja, "
        query = query & "imp_comprobante_venta, "
        query = query & "fk_id_comprobante_venta) "
        query = query & "VALUES (" & CLng(v_fk_id_recibo) & ", "
        query = query & CLng(v_fk_id_caja) & ", "
        ' CDbl parses the text with the current culture, and the result is printed with
        ' InvariantCulture so the SQL always gets a dot as the decimal separator. For example,
        ' "1234,5" under a comma-decimal culture becomes 1234.5.
        query = query & CDbl(v_imp_comprobante_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CLng(v_fk_id_comprobante_venta) & ") "
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        guardarNotaCreditoVenta_en_Recibo = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        v_fk_id_comprobante_venta = fk_id_comprobante_venta
    End Sub

    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        v_fk_id_recibo = fk_id_recibo
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Sub setimp_comprobante_venta(ByVal imp_comprobante_venta As String)
        v_imp_comprobante_venta = imp_comprobante_venta
    End Sub

    ''' <summary>
    ''' Converts the string field to Long implicitly, so an empty field throws InvalidCastException.
    ''' </summary>
    Public Function getfk_id_caja() As Long
        getfk_id_caja = v_fk_id_caja
    End Function

    ''' <summary>
    ''' Copies the three foreign keys and the row id from the result after closing, with no check
    ''' for an empty result.
    ''' </summary>
    Public Sub getNotaCreditoVenta_en_Recibo(ByVal id_nota_credito_venta_en_recibo As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT ncvr.id_nota_credito_venta_en_recibo, "
        query = query & "ncvr.fk_id_recibo, "
        query = query & "ncvr.fk_id_caja, "
        query = query & "ncvr.fk_id_comprobante_venta "
        query = query & "FROM Notas_Creditos_Ventas_en_Recibos AS ncvr "
        query = query & "WHERE ncvr.id_nota_credito_venta_en_recibo = " & id_nota_credito_venta_en_recibo & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_nota_credito_venta_en_recibo = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_nota_credito_venta_en_recibo"))
        v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))
    End Sub

    Public Function getfk_id_comprobante_venta() As Long
        getfk_id_comprobante_venta = v_fk_id_comprobante_venta
    End Function

    Public Function getid_nota_credito_venta_en_recibo() As Long
        getid_nota_credito_venta_en_recibo = v_id_nota_credito_venta_en_recibo
    End Function

    Public Function getfk_id_recibo() As Long
        getfk_id_recibo = v_fk_id_recibo
    End Function

    ''' <summary>
    ''' Deletes every note row attached to the receipt.
    ''' </summary>
    Public Function eliminarNotaCreditoVenta_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Notas_Creditos_Ventas_en_Recibos "
        query = query & "WHERE (fk_id_recibo = " & fk_id_recibo & ") "

        eliminarNotaCreditoVenta_en_Recibo_x_idRecibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Filters by comprobante, so that comprobante's rows are removed from every receipt.
    ''' </summary>
    Public Function eliminarNotaCreditoVenta_en_Recibo(ByVal fk_id_comprobante_venta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query = query & "FROM Notas_Creditos_Ventas_en_Recibos "
        query = query & "WHERE (fk_id_comprobante_venta = " & fk_id_comprobante_venta & ") "

        eliminarNotaCreditoVenta_en_Recibo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function actualizarCaja_x_IDRecibo(ByVal idRecibo As Long, ByVal IDcaja As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Notas_Creditos_Ventas_en_Recibos "
        query = query & "SET fk_id_caja = " & IDcaja & " "
        query = query & "WHERE (fk_id_recibo = " & idRecibo & ")"

        actualizarCaja_x_IDRecibo = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Checks whether the comprobante already sits in a receipt. On a match it also stores that
    ''' row's fk_id_recibo, which getfk_id_recibo then returns. SELECT * fetches every column, but
    ''' only fk_id_recibo is copied.
    ''' </summary>
    Public Function existeNotaCreditoVenta_en_Recibo(ByVal idCV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT * "
        query = query & "FROM Notas_Creditos_Ventas_en_Recibos "
        query = query & "WHERE (fk_id_comprobante_venta = " & idCV & ") "
        conPostgreSQL.consultas(query)
        If (conPostgreSQL.estaVacio()) Then
            existeNotaCreditoVenta_en_Recibo = False
        Else
            v_fk_id_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_recibo"))
            existeNotaCreditoVenta_en_Recibo = True

        End If
        conPostgreSQL.closeConection()
    End Function

End Class
