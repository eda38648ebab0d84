''' <summary>
''' Keeps one row that links a receipt, a cash box and another payment method, and reads, writes and
''' deletes such rows in the Otro_Medio_de_Pago_en_Recibos table. The key fields are held as strings
''' and turned into Long only when SQL is built or a getter is called. Each database method puts a
''' new connection into the shared mdlClasesSistema.conPostgreSQL, opens it, runs one SQL statement
''' built by joining strings, closes it and returns the connection's result. To insert, call
''' nuevoOtro_Medio_de_Pago_en_Recibo, then the three setters, then
''' guardarOtro_Medio_de_Pago_en_Recibo. To read, call getOtro_Medio_de_Pago_en_Recibo first and
''' then the getters.
''' </summary>
Public Class clsOtro_Medio_De_Pago_en_Recibo
    ''' <summary>
    ''' Used only when loading, to turn null database fields into plain values before they are
    ''' stored as strings.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' query is shared by every method and rebuilt from scratch each time.
    ''' </summary>
    Dim MensajedeError, query As String
    ' datos de la clase
    Private v_id_otro_medio_de_pago_en_recibo As String
    Private v_fk_id_recibo As String
    Private v_fk_id_otro_medio_de_pago As String
    Private v_fk_id_caja As String


    ''' <summary>
    ''' Empty strings make every Long getter throw until the field is set or loaded, because CLng
    ''' cannot convert "".
    ''' </summary>
    Public Sub nuevoOtro_Medio_de_Pago_en_Recibo()
        v_id_otro_medio_de_pago_en_recibo = ""
        v_fk_id_otro_medio_de_pago = ""
        v_fk_id_recibo = ""
        v_fk_id_caja = ""
    End Sub

    ''' <summary>
    ''' The primary key is not sent, so the table must generate it.
    ''' </summary>
    Function guardarOtro_Medio_de_Pago_en_Recibo() As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "INSERT INTO Otro_Medio_de_Pago_en_Recibos "
        query = query & "(fk_id_recibo, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_otro_medio_de_pago) "
        ' Passing each string through CLng and back puts only a number into the SQL: "0042"
        ' becomes 42, and text that is not numeric throws here instead of reaching the database.
        query = query & "VALUES (" & CStr(CLng(v_fk_id_recibo)) & ", "
        query = query & CStr(CLng(v_fk_id_caja)) & ", "
        query = query & CStr(CLng(v_fk_id_otro_medio_de_pago)) & ") "

        Dim resp As Boolean
        resp = mdlClasesSistema.conPostgreSQL.insercion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return resp
    End Function

    ''' <summary>
    ''' Changes the cash box of the single row whose primary key matches. The Boolean comes from the
    ''' connection's actualizacion.
    ''' </summary>
    Function actualizarCaja(ByVal idOtroMedioDePagoEnRecibo As Long, idCaja As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "UPDATE Otro_Medio_de_Pago_en_Recibos "
        query = query & "SET fk_id_caja = " & idCaja & " "
        query = query & "WHERE (id_otro_medio_de_pago_en_recibo = " & CStr(idOtroMedioDePagoEnRecibo) & ")"

        'ejecutamos la sentencia
        Dim bol As Boolean
        bol = mdlClasesSistema.conPostgreSQL.actualizacion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return bol
    End Function

    ''' <summary>
    ''' Changes the cash box of every row that belongs to the receipt, for example when the whole
    ''' receipt moves to another cash box.
    ''' </summary>
    Function actualizarCaja_x_IDRecibo(ByVal idRecibo As Long, ByVal IDcaja As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "UPDATE Otro_Medio_de_Pago_en_Recibos "
        query = query & "SET fk_id_caja = " & IDcaja & " "
        query = query & "WHERE (fk_id_recibo = " & CStr(idRecibo) & ")"

        'ejecutamos la sentencia
        Dim bol As Boolean
        bol = mdlClasesSistema.conPostgreSQL.actualizacion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return bol
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub


    Public Sub setfk_id_otro_medio_de_pago(ByVal fk_id_otro_medio_de_pago As String)
        Me.v_fk_id_otro_medio_de_pago = fk_id_otro_medio_de_pago
    End Sub
    Public Sub setfk_id_recibo(ByVal fk_id_recibo As String)
        Me.v_fk_id_recibo = fk_id_recibo
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        Me.v_fk_id_caja = fk_id_caja
    End Sub
    ''' <summary>
    ''' Throws if the field is empty or not numeric.
    ''' </summary>
    Function getfk_id_caja() As Long
        getfk_id_caja = CLng(v_fk_id_caja)
    End Function
    ''' <summary>
    ''' Fills this object's fields from the row with the given primary key. The connection is closed
    ''' before the fields are read, so getCampo reads values that the connection keeps after
    ''' consultas.
    ''' </summary>
    Public Sub getOtro_Medio_de_Pago_en_Recibo(ByVal id_otro_medio_de_pago_en_recibo As Long)
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "SELECT ompr.id_otro_medio_de_pago_en_recibo, "
        query = query & "ompr.fk_id_recibo, "
        query = query & "ompr.fk_id_caja, "
        query = query & "ompr.fk_id_otro_medio_de_pago "
        query = query & "FROM Otro_Medio_de_Pago_en_Recibos AS ompr "
        query = query & "WHERE ompr.id_otro_medio_de_pago_en_recibo = " & CStr(id_otro_medio_de_pago_en_recibo) & " "

        ' ejecutamos la consulta
        mdlClasesSistema.conPostgreSQL.consultas(query)
        'cerramos la conexion con la BD 
        mdlClasesSistema.conPostgreSQL.closeConection()

        ' extraer de la clase conexion la informacion de los campos y 
        ' guardarla en esta clase
        v_id_otro_medio_de_pago_en_recibo = CStr(util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_otro_medio_de_pago_en_recibo")))
        ' The primary key goes through obtenerNumeroNoNulo, while the foreign keys go through
        ' obtenerValorNoNulo.
        v_fk_id_otro_medio_de_pago = CStr(util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_otro_medio_de_pago")))
        v_fk_id_recibo = CStr(util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_recibo")))
        v_fk_id_caja = CStr(util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_caja")))
    End Sub

    Function getfk_id_otro_medio_de_pago() As Long
        getfk_id_otro_medio_de_pago = CLng(v_fk_id_otro_medio_de_pago)
    End Function
    Function getid_otro_medio_de_pago_en_recibo() As Long
        getid_otro_medio_de_pago_en_recibo = CLng(v_id_otro_medio_de_pago_en_recibo)
    End Function
    Function getfk_id_recibo() As Long
        getfk_id_recibo = CLng(v_fk_id_recibo)
    End Function

    ''' <summary>
    ''' The filter is on the payment method's foreign key, so this deletes every receipt link to
    ''' that method, not just one row.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago_en_Recibo(ByVal fk_id_otro_medio_de_pago As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Otro_Medio_de_Pago_en_Recibos "
        query = query & "WHERE (fk_id_otro_medio_de_pago = " & CStr(fk_id_otro_medio_de_pago) & ") "

        Dim resp As Boolean
        resp = mdlClasesSistema.conPostgreSQL.eliminacion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return resp
    End Function

    ''' <summary>
    ''' Deletes all payment method links of one receipt.
    ''' </summary>
    Public Function eliminarOtro_Medio_de_Pago_en_Recibo_x_idRecibo(ByVal fk_id_recibo As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Otro_Medio_de_Pago_en_Recibos "
        query = query & "WHERE (fk_id_recibo = " & CStr(fk_id_recibo) & ") "

        Dim resp As Boolean
        resp = mdlClasesSistema.conPostgreSQL.eliminacion(query)
        mdlClasesSistema.conPostgreSQL.closeConection()
        Return resp
    End Function

End Class
