''' <summary>
''' Links a purchase credit note, identified by fk_id_comprobante_compra, to a payment and a cash
''' box through rows of Notas_Creditos_Compras_en_Pagos. Fields are cleared with
''' nuevoNotaCreditoCompra_en_Pago, filled by the set methods and saved with
''' guardarNotaCreditoCompra_en_Pago, or they are loaded from one row by
''' getNotaCreditoCompra_en_Pago. existeNotaCreditoCompra_en_Pago looks up a link by credit note
''' and, when one is found, leaves that row's payment id in the field read by getfk_id_pago. Each
''' database method sets conPostgreSQL to a new connection object, opens it and closes it before
''' returning.
''' </summary>
Public Class clsNota_Credito_Compra_en_Pago

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    Dim v_id_nota_credito_compra_en_pago, v_fk_id_pago, v_fk_id_comprobante_compra, v_fk_id_caja As String

    Public Sub nuevoNotaCreditoCompra_en_Pago()
        v_id_nota_credito_compra_en_pago = ""
        v_fk_id_comprobante_compra = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' All three ids are converted to Long while the query is built, before the connection object
    ''' is created. An empty or non-numeric id therefore throws without any connection being opened.
    ''' </summary>
    Function guardarNotaCreditoCompra_en_Pago() As Boolean
        'armo la sentencia sql si no hay errores
        query = "INSERT INTO Notas_Creditos_Compras_en_Pagos "
        query = query & "(fk_id_pago, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_comprobante_compra) "
        query = query & "VALUES (" & CType(v_fk_id_pago, Long) & ", "
        query = query & CType(v_fk_id_caja, Long) & ", "
        query = query & CType(v_fk_id_comprobante_compra, Long) & ") "
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Dim estado As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_comprobante_compra(ByVal fk_id_comprobante_compra As String)
        v_fk_id_comprobante_compra = fk_id_comprobante_compra
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    Public Function getfk_id_caja() As Long
        Return CType(v_fk_id_caja, Long)
    End Function

    ''' <summary>
    ''' The fields are taken from conPostgreSQL after closeConection, from the result that consultas
    ''' loaded. Only the row's own id passes through obtenerNumeroNoNulo; the foreign keys pass
    ''' through obtenerValorNoNulo.
    ''' </summary>
    Public Sub getNotaCreditoCompra_en_Pago(ByVal id_nota_credito_compra_en_pago As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT nccp.id_nota_credito_compra_en_pago, "
        query = query & "nccp.fk_id_pago, "
        query = query & "nccp.fk_id_caja, "
        query = query & "nccp.fk_id_comprobante_compra "
        query = query & "FROM Notas_Creditos_Compras_en_Pagos AS nccp "
        query = query & "WHERE nccp.id_nota_credito_compra_en_pago = " & id_nota_credito_compra_en_pago & " "
        'establezo la consulta
        Call conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_nota_credito_compra_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_nota_credito_compra_en_pago"))
        v_fk_id_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    ''' <summary>
    ''' CType to Long throws when the field is empty, as it is right after
    ''' nuevoNotaCreditoCompra_en_Pago.
    ''' </summary>
    Public Function getfk_id_comprobante_compra() As Long
        Return CType(v_fk_id_comprobante_compra, Long)
    End Function

    Public Function getid_nota_credito_compra_en_pago() As Long
        Return CType(v_id_nota_credito_compra_en_pago, Long)
    End Function

    Public Function getfk_id_pago() As Long
        Return CType(v_fk_id_pago, Long)
    End Function

    ''' <summary>
    ''' Removes every credit-note link of one payment, whichever credit notes they refer to.
    ''' </summary>
    Function eliminarNotaCreditoCompra_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "DELETE "
        query = query & "FROM Notas_Creditos_Compras_en_Pagos "
        query = query & "WHERE (fk_id_pago = " & fk_id_pago & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

    ''' <summary>
    ''' Removes every link of one credit note, whichever payments it was used in.
    ''' </summary>
    Function eliminarNotaCreditoCompra_en_Pago(ByVal fk_id_comprobante_compra As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "DELETE "
        query = query & "FROM Notas_Creditos_Compras_en_Pagos "
        query = query & "WHERE (fk_id_comprobante_compra = " & fk_id_comprobante_compra & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

    ''' <summary>
    ''' Returns True when at least one link row exists for credit note idCC. The result is assigned
    ''' to the function name, and the connection is closed on both branches before the function
    ''' ends.
    ''' </summary>
    Function existeNotaCreditoCompra_en_Pago(ByVal idCC As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT * "
        query = query & "FROM Notas_Creditos_Compras_en_Pagos "
        query = query & "WHERE (fk_id_comprobante_compra = " & idCC & ") "
        'establezco la consulta
        Call conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            ' When nothing is found, v_fk_id_pago keeps whatever value it had before.
            existeNotaCreditoCompra_en_Pago = False
        Else
            ' Only the payment id of the row that getCampo reads is kept. Afterwards getfk_id_pago
            ' reflects the found link, while getfk_id_caja and getid_nota_credito_compra_en_pago
            ' keep their earlier values.
            v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
            existeNotaCreditoCompra_en_Pago = True
        End If
        conPostgreSQL.closeConection()
    End Function

End Class
