' Links a sales voucher to a debit note voucher in Notas_Debitos_Ventas_Mipymes and answers
' lookups on those links. To insert, reset with nuevaNota_Debito_Venta_Mipyme, set both foreign
' keys, then call guardarNota_Debito_Venta_Mipyme. Each method opens a fresh connection in
' conPostgreSQL, runs one concatenated statement and closes it. The two checks by origin voucher
' set MensajedeError when they find a match.
Imports ClasesConexionGestionIntegral

Public Class clsNota_Debito_Venta_Mipyme

    Private util As clsUtilidades
    Private MensajedeError, query As String
    Private v_id_nota_debito_venta_mipyme As String
    ''' <summary>
    ''' Held as the text of a Long. After a reset it is "", which makes the insert throw until both
    ''' setters have run.
    ''' </summary>
    Private v_fk_id_comprobante_venta As String
    Private v_fk_id_comprobante_nota_debito_venta As String

    Public Sub New()
        util = New clsUtilidades
    End Sub

    Public Sub nuevaNota_Debito_Venta_Mipyme()
        v_fk_id_comprobante_nota_debito_venta = ""
        v_fk_id_comprobante_venta = ""
        v_id_nota_debito_venta_mipyme = ""
    End Sub

    Public Function guardarNota_Debito_Venta_Mipyme() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Notas_Debitos_Ventas_Mipymes "
        query &= "(fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_nota_debito_venta) "
        ' CLng rejects empty or non-numeric fields with InvalidCastException before any SQL
        ' reaches the database.
        query &= "VALUES (" & CLng(v_fk_id_comprobante_venta) & ", "
        query &= CLng(v_fk_id_comprobante_nota_debito_venta) & ") "

        guardarNota_Debito_Venta_Mipyme = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        ' A value such as "7.4" is stored as "7", and non-numeric text throws here.
        Me.v_fk_id_comprobante_venta = CLng(fk_id_comprobante_venta)
    End Sub

    Public Sub setfk_id_comprobante_nota_debito_venta(ByVal fk_id_comprobante_nota_debito_venta As String)
        Me.v_fk_id_comprobante_nota_debito_venta = CLng(fk_id_comprobante_nota_debito_venta)
    End Sub

    ''' <summary>
    ''' Deletes by the debit note voucher's id, so removing one note drops only its own links and
    ''' leaves the other notes of the same origin voucher in place.
    ''' </summary>
    Public Function eliminarNota_Debito_Venta_Mipyme(ByVal fk_id_comprobante_nota_debito_venta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Notas_Debitos_Ventas_Mipymes "
        query &= "WHERE (fk_id_comprobante_nota_debito_venta = " & fk_id_comprobante_nota_debito_venta & ") "

        eliminarNota_Debito_Venta_Mipyme = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Looks up a link by its own id. On a hit, only v_id_nota_debito_venta_mipyme is refreshed.
    ''' </summary>
    Public Function existeNota_Debito_Venta_Mipyme(ByVal id_nota_debito_venta_mipyme As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT id_nota_debito_venta_mipyme, "
        query &= "fk_id_comprobante_venta, "
        query &= "fk_id_comprobante_nota_debito_venta "
        query &= "FROM Notas_Debitos_Ventas_Mipymes "
        query &= "WHERE (id_nota_debito_venta_mipyme = " & id_nota_debito_venta_mipyme & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            existeNota_Debito_Venta_Mipyme = False

        Else

            existeNota_Debito_Venta_Mipyme = True
            v_id_nota_debito_venta_mipyme = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_nota_debito_venta_mipyme"))

        End If

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Goes from a debit note voucher back to the sales voucher it was issued against. The value is
    ''' read from the fetched row after the connection is closed.
    ''' </summary>
    Public Function traer_idComprobanteOriginal_x_id_comprobante_nota_debito(ByVal id_comprobante_nota_debito As Long) As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT fk_id_comprobante_venta "
        query &= "FROM Notas_Debitos_Ventas_Mipymes "
        query &= "WHERE (fk_id_comprobante_nota_debito_venta = " & id_comprobante_nota_debito & ") "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        traer_idComprobanteOriginal_x_id_comprobante_nota_debito = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))

    End Function

    ''' <summary>
    ''' Checks the debit-note links of idComprobanteVenta. The join requires the note voucher to
    ''' exist in Comprobantes_Ventas, in any state.
    ''' </summary>
    Public Function existeNotaCredito_x_Comprobante_Ventas(ByVal idComprobanteVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ncv.id_nota_debito_venta_mipyme "
        query &= "FROM Notas_Debitos_Ventas_Mipymes AS ncv, "
        query &= "Comprobantes_Ventas AS cv "
        query &= "WHERE ncv.fk_id_comprobante_nota_debito_venta = cv.id_comprobante_venta "
        query &= "AND ncv.fk_id_comprobante_venta = " & idComprobanteVenta & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then

            existeNotaCredito_x_Comprobante_Ventas = False

        Else

            existeNotaCredito_x_Comprobante_Ventas = True
            MensajedeError = "Existen Notas de Débito de este comprobante.!"

        End If

    End Function

    ''' <summary>
    ''' Runs the same check, restricted to note vouchers whose state is lowercase 'activo', and sets
    ''' the same message as the unfiltered check.
    ''' </summary>
    Public Function existeNota_Credito_Activa_x_Comprobante_Ventas(ByVal idComprobanteVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ncv.id_nota_debito_venta_mipyme "
        query &= "FROM Notas_Debitos_Ventas_Mipymes AS ncv, "
        query &= "Comprobantes_Ventas AS cv "
        query &= "WHERE ncv.fk_id_comprobante_nota_debito_venta = cv.id_comprobante_venta "
        query &= "AND ncv.fk_id_comprobante_venta = " & idComprobanteVenta & " "
        query &= "AND cv.estado_comprobante_venta = 'activo' "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then

            existeNota_Credito_Activa_x_Comprobante_Ventas = False

        Else

            existeNota_Credito_Activa_x_Comprobante_Ventas = True
            MensajedeError = "Existen Notas de Débito de este comprobante.!"

        End If

    End Function

    ''' <summary>
    ''' Returns the last message set. Nothing in this class clears it, so a later False result
    ''' leaves an older message in place.
    ''' </summary>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

End Class
