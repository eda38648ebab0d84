' Stores and queries links in Comprobantes_Ventas_Relacionados between a sales voucher
' (fk_id_comprobante_venta) and a voucher related to it (fk_id_comprobante_relacionado). Every
' method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens it, runs one SQL string built
' by concatenation, and closes it. Several methods read the fetched row from conPostgreSQL after
' that close. To insert a link, call nuevaComprobante_Relacionado, then both setters, then
' guardarComprobante_Relacionado. The existence checks set MensajedeError only when they find
' rows, and getMensajedeError returns the last message set.
Imports ClasesConexionGestionIntegral

Public Class clsComprobante_Venta_Relacionado

    Private util As clsUtilidades
    ''' <summary>
    ''' Nothing in this class clears MensajedeError, so after a check returns False it still holds
    ''' the message from an earlier True result.
    ''' </summary>
    Private MensajedeError, query As String
    ''' <summary>
    ''' The ids are kept as text: the setters store the digits of a Long, and
    ''' nuevaComprobante_Relacionado resets them to "".
    ''' </summary>
    Private v_id_comprobante_venta_relacionado As String
    Private v_fk_id_comprobante_venta As String
    Private v_fk_id_comprobante_relacionado As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    ''' <summary>
    ''' Empties all three ids. After this, guardarComprobante_Relacionado throws until both setters
    ''' have been called, because CLng("") fails.
    ''' </summary>
    Public Sub nuevaComprobante_Relacionado()
        v_fk_id_comprobante_relacionado = ""
        v_fk_id_comprobante_venta = ""
        v_id_comprobante_venta_relacionado = ""
    End Sub

    Public Function guardarComprobante_Relacionado() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Comprobantes_Ventas_Relacionados "
        query &= "(fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_relacionado) "
        ' CLng lets only numeric text into the statement. An empty or non-numeric field raises
        ' InvalidCastException before anything reaches the database.
        query &= "VALUES (" & CLng(v_fk_id_comprobante_venta) & ", "
        query &= CLng(v_fk_id_comprobante_relacionado) & ") "

        guardarComprobante_Relacionado = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' The value is converted before it is stored, so the field holds a whole number as text. For
    ''' example, "12.6" is stored as "13", and non-numeric text throws here rather than at save
    ''' time.
    ''' </summary>
    Public Sub setfk_id_comprobante_relacionado(ByVal fk_id_comprobante_relacionado As String)
        Me.v_fk_id_comprobante_relacionado = CLng(fk_id_comprobante_relacionado)
    End Sub

    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        Me.v_fk_id_comprobante_venta = CLng(fk_id_comprobante_venta)
    End Sub

    ''' <summary>
    ''' Deletes every link whose origin voucher is IDCV, not a single link chosen by its own id.
    ''' </summary>
    Public Function eliminarComprobante_Relacionado(ByVal IDCV As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Comprobantes_Ventas_Relacionados "
        query &= "WHERE (fk_id_comprobante_venta = " & IDCV & ") "

        eliminarComprobante_Relacionado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Looks up one link by its own primary key. On a hit, only v_id_comprobante_venta_relacionado
    ''' is loaded; the two foreign keys keep their previous values.
    ''' </summary>
    Public Function existeComprobante_Relacionado(ByVal id_comprobante_venta_relacionado As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select id_comprobante_venta_relacionado, "
        query &= "fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_relacionado "
        query &= "FROM Comprobantes_Ventas_Relacionados "
        query &= "WHERE (id_comprobante_venta_relacionado = " & id_comprobante_venta_relacionado & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            existeComprobante_Relacionado = False

        Else

            existeComprobante_Relacionado = True

            v_id_comprobante_venta_relacionado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_relacionado"))

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Reverse lookup that goes from a related voucher id back to the voucher it was linked from.
    ''' </summary>
    Public Function traer_idComprobanteOriginal_x_id_comprobante_relacionado(ByVal id_comprobante_relacionado As Long) As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select fk_id_comprobante_venta "
        query &= "FROM Comprobantes_Ventas_Relacionados "
        query &= "WHERE (fk_id_comprobante_relacionado = " & id_comprobante_relacionado & ") "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The field is read after closeConection, from the row that conPostgreSQL fetched. It
        ' passes through obtenerNumeroNoNulo before being returned as a Long.
        traer_idComprobanteOriginal_x_id_comprobante_relacionado = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))

    End Function

    ''' <summary>
    ''' The join with Comprobantes_Ventas counts a link only when its related voucher exists in that
    ''' table, whatever that voucher's state is.
    ''' </summary>
    Public Function existeComprobanteRelacionado_x_Comprobante_Ventas(ByVal idComprobanteVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select ncv.id_comprobante_venta_relacionado "
        query &= "FROM Comprobantes_Ventas_Relacionados As ncv, "
        query &= "Comprobantes_Ventas As cv "
        query &= "WHERE ncv.fk_id_comprobante_relacionado = cv.id_comprobante_venta "
        query &= "And ncv.fk_id_comprobante_venta = " & idComprobanteVenta & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then

            existeComprobanteRelacionado_x_Comprobante_Ventas = False

        Else

            existeComprobanteRelacionado_x_Comprobante_Ventas = True
            MensajedeError = "Existen Notas de Crédito/Débitos de este comprobante.!"

        End If

    End Function

    ''' <summary>
    ''' Counts only related vouchers whose state is 'activo'.
    ''' </summary>
    Public Function existeComprobanteRelacionado_Activo_x_Comprobante_Ventas(ByVal idComprobanteVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select ncv.id_comprobante_venta_relacionado "
        query &= "FROM Comprobantes_Ventas_Relacionados As ncv, "
        query &= "Comprobantes_Ventas As cv "
        query &= "WHERE ncv.fk_id_comprobante_relacionado = cv.id_comprobante_venta "
        query &= "And ncv.fk_id_comprobante_venta = " & idComprobanteVenta & " "
        ' This filters on the related voucher's state, not the origin's, and the comparison is
        ' with lowercase 'activo'.
        query &= "And cv.estado_comprobante_venta = 'activo' "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then

            existeComprobanteRelacionado_Activo_x_Comprobante_Ventas = False

        Else

            existeComprobanteRelacionado_Activo_x_Comprobante_Ventas = True
            MensajedeError = "Existen Notas de Crédito de este comprobante.!"

        End If

    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    ''' <summary>
    ''' Loads a link by its own id into the fields. fk_id_comprobante_venta goes through
    ''' obtenerNumeroNoNulo and the link id through obtenerValorNoNulo, while
    ''' fk_id_comprobante_relacionado keeps its previous value.
    ''' </summary>
    Public Sub getComprobante_Venta_Relacionado(ByVal idCVR As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "id_comprobante_venta_relacionado, "
        query &= "fk_id_comprobante_venta, "
        query &= "nro, "
        query &= "nro_suc, "
        query &= "nro_tipo_afip, "
        query &= "fecha, "
        query &= "tipo, "
        query &= "fk_id_comprobante_relacionado "
        query &= "FROM Comprobantes_Ventas_Relacionados "
        query &= "WHERE id_comprobante_venta_relacionado = " & idCVR & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_fk_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_id_comprobante_venta_relacionado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_comprobante_venta_relacionado"))

    End Sub

End Class
