''' <summary>
''' Records links between a payment, a cash box and a cash bank deposit in
''' Efectivo_Deposito_Bancario_en_Pagos, keeping the ids as strings until they are saved or read
''' back as Long. The usual order is nuevoEfectivo_Deposito_Bancario_en_Pago, then the three set
''' methods, then guardarEfectivo_Deposito_Bancario_en_Pago. getEfectivo_Deposito_Bancario_en_Pago
''' fills the same fields from one row selected by its own id. Links can be removed either by
''' deposit id or by payment id, and each of these methods opens and closes its own connection.
''' </summary>
Public Class clsEfectivo_Deposito_Bancario_en_Pagos

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' All four ids are stored as text. The INSERT and the Long getters convert them, so an empty
    ''' value throws at that point.
    ''' </summary>
    Dim v_id_efectivo_deposito_bancario_en_pago, v_fk_id_pago, v_fk_id_efectivo_deposito_bancario, v_fk_id_caja As String

    Public Sub nuevoEfectivo_Deposito_Bancario_en_Pago()
        v_id_efectivo_deposito_bancario_en_pago = ""
        v_fk_id_efectivo_deposito_bancario = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The query is built before the connection is opened, so an empty or non-numeric id makes
    ''' CType throw before any connection exists.
    ''' </summary>
    Function guardarEfectivo_Deposito_Bancario_en_Pago() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        'armo la sentencia sql si no hay errores
        query = "INSERT INTO Efectivo_Deposito_Bancario_en_Pagos "
        query = query & "(fk_id_pago, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_efectivo_deposito_bancario) "
        query = query & "VALUES (" & CType(v_fk_id_pago, Long) & ", "
        query = query & CType(v_fk_id_caja, Long) & ", "
        query = query & CType(v_fk_id_efectivo_deposito_bancario, Long) & ") "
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

    Public Sub setfk_id_efectivo_deposito_bancario(ByVal fk_id_efectivo_deposito_bancario As String)
        v_fk_id_efectivo_deposito_bancario = fk_id_efectivo_deposito_bancario
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub

    ''' <summary>
    ''' Throws when the stored caja id is empty or not numeric, as it is right after
    ''' nuevoEfectivo_Deposito_Bancario_en_Pago.
    ''' </summary>
    Public Function getfk_id_caja() As Long
        Return CType(v_fk_id_caja, Long)
    End Function

    ''' <summary>
    ''' Fills the fields from the row with the given id, reading them after closeConection from the
    ''' result that consultas loaded. The row's own id passes through obtenerNumeroNoNulo, and the
    ''' three foreign keys pass through obtenerValorNoNulo.
    ''' </summary>
    Public Sub getEfectivo_Deposito_Bancario_en_Pago(ByVal id_efectivo_deposito_bancario_en_pago As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT edbp.id_efectivo_deposito_bancario_en_pago, "
        query = query & "edbp.fk_id_pago, "
        query = query & "edbp.fk_id_caja, "
        query = query & "edbp.fk_id_efectivo_deposito_bancario "
        query = query & "FROM Efectivo_Deposito_Bancario_en_Pagos AS edbp "
        query = query & "WHERE edbp.id_efectivo_deposito_bancario_en_pago = " & id_efectivo_deposito_bancario_en_pago & " "
        'establezco la consulta
        Call conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_efectivo_deposito_bancario_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_efectivo_deposito_bancario_en_pago"))
        v_fk_id_efectivo_deposito_bancario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_efectivo_deposito_bancario"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    Public Function getfk_id_efectivo_deposito_bancario() As Long
        Return CType(v_fk_id_efectivo_deposito_bancario, Long)
    End Function

    Public Function getid_efectivo_deposito_bancario_en_pago() As Long
        Return CType(v_id_efectivo_deposito_bancario_en_pago, Long)
    End Function

    Public Function getfk_id_pago() As Long
        Return CType(v_fk_id_pago, Long)
    End Function

    ''' <summary>
    ''' Deletes every link row of one deposit, not a single link chosen by its own id. A deposit
    ''' linked to several payments loses all of its links.
    ''' </summary>
    Function eliminarEfectivo_Deposito_Bancario_en_Pago(ByVal fk_id_efectivo_deposito_bancario As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "DELETE "
        query = query & "FROM Efectivo_Deposito_Bancario_en_Pagos "
        query = query & "WHERE (fk_id_efectivo_deposito_bancario = " & fk_id_efectivo_deposito_bancario & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

    ''' <summary>
    ''' Deletes every link row of one payment. The deposit rows they pointed to stay in
    ''' Efectivo_Deposito_Bancario until
    ''' clsEfectivos_Deposito_Bancario.eliminarEfectivos_Deposito_Bancario_sin_enlazar removes the
    ''' ones no longer referenced.
    ''' </summary>
    Function eliminarEfectivo_Deposito_Bancario_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "DELETE "
        query = query & "FROM Efectivo_Deposito_Bancario_en_Pagos "
        query = query & "WHERE (fk_id_pago = " & fk_id_pago & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

End Class
