' Represents one row of pagos_saldos_sin_imputar_en_pago, which links a pago to a pago_con_saldo
' with an amount and a description. Callers fill the string fields through the setters, guardar
' turns them into SQL literals and inserts them, and getPago_Saldo_Sin_Imputar_En_Pago refills the
' fields from the row with a given id. Each database method assigns a new clsConectarPostgreSQL to
' conPostgreSQL, opens it, runs one statement and closes it. The two delete methods remove every
' row that matches a pago id or a pago_con_saldo id.
Imports ClasesConexionGestionIntegral
Public Class clsPago_Saldo_Sin_Imputar_En_Pago
    Private util As clsUtilidades
    Private MensajedeError As String
    Private query As String

    ''' <summary>
    ''' All fields are held as strings, and the numeric ones are converted with CLng or CDbl only
    ''' when a query is built or a Long getter is called.
    ''' </summary>
    Private v_id_pago_saldo_sin_imputar_en_pago As String
    Private v_fk_id_pago As String
    Private v_fk_id_pago_con_saldo As String
    Private v_imp_pago_saldo_sin_imputar_en_pago As String
    Private v_des_pago_saldo_sin_imputar_en_pago As String

    Public Sub New()
        util = New clsUtilidades()
    End Sub

    ''' <summary>
    ''' Leaves every field as an empty string. guardar cannot run on that state, because CLng and
    ''' CDbl throw on an empty string, so both ids and the amount must be set first.
    ''' </summary>
    Public Sub nuevoPago_Saldo_Sin_Imputar_En_Pago()
        v_id_pago_saldo_sin_imputar_en_pago = ""
        v_fk_id_pago_con_saldo = ""
        v_fk_id_pago = ""
        v_imp_pago_saldo_sin_imputar_en_pago = ""
        v_des_pago_saldo_sin_imputar_en_pago = ""
    End Sub

    Public Function guardarPago_Saldo_Sin_Imputar_En_Pago() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        query = "INSERT INTO pagos_saldos_sin_imputar_en_pago "
        query += "(fk_id_pago, "
        query += "imp_pago_saldo_sin_imputar_en_pago, "
        query += "des_pago_saldo_sin_imputar_en_pago, "
        query += "fk_id_pago_con_saldo) "
        ' CLng turns the id text into a number, so only digits reach the SQL text. A non-numeric
        ' id throws before openConection is reached.
        query += "VALUES (" & CLng(v_fk_id_pago) & ", "
        ' CDbl parses with the current culture and InvariantCulture writes a point as the decimal
        ' separator, so "12,5" under a comma culture is written as 12.5.
        query += CDbl(v_imp_pago_saldo_sin_imputar_en_pago).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Doubling single quotes keeps the description inside its literal: it's becomes 'it''s'.
        query += "'" + Replace(v_des_pago_saldo_sin_imputar_en_pago, "'", "''") + "', "
        query += CLng(v_fk_id_pago_con_saldo) & ") "
        conPostgreSQL.openConection("")
        ' Assigning to the function name does not leave the function, so closeConection still runs
        ' after the insert result is stored.
        guardarPago_Saldo_Sin_Imputar_En_Pago = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_pago_con_saldo(ByVal fk_id_pago_con_saldo As String)
        v_fk_id_pago_con_saldo = fk_id_pago_con_saldo
    End Sub

    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub

    Public Sub setimp_pago_saldo_sin_imputar_en_pago(ByVal imp_pago_saldo_sin_imputar_en_pago As String)
        v_imp_pago_saldo_sin_imputar_en_pago = imp_pago_saldo_sin_imputar_en_pago
    End Sub

    Public Sub setdes_pago_saldo_sin_imputar_en_pago(ByVal des_pago_saldo_sin_imputar_en_pago As String)
        v_des_pago_saldo_sin_imputar_en_pago = des_pago_saldo_sin_imputar_en_pago
    End Sub

    Public Function getimp_pago_saldo_sin_imputar_en_pago() As String
        getimp_pago_saldo_sin_imputar_en_pago = v_imp_pago_saldo_sin_imputar_en_pago
    End Function

    ''' <summary>
    ''' Runs the SELECT and closes the connection, and only then reads the columns through getCampo,
    ''' so the values come from the result that consultas already fetched. The id and the amount go
    ''' through obtenerNumeroNoNulo and the other columns through obtenerValorNoNulo before they are
    ''' stored as strings.
    ''' </summary>
    Public Sub getPago_Saldo_Sin_Imputar_En_Pago(ByVal idPSSIP As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT pssip.id_pago_saldo_sin_imputar_en_pago, "
        query += "pssip.fk_id_pago, "
        query += "pssip.imp_pago_saldo_sin_imputar_en_pago, "
        query += "pssip.des_pago_saldo_sin_imputar_en_pago, "
        query += "pssip.fk_id_pago_con_saldo "
        query += "FROM pagos_saldos_sin_imputar_en_pago AS pssip "
        query += "WHERE pssip.id_pago_saldo_sin_imputar_en_pago = " & idPSSIP & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()
        v_id_pago_saldo_sin_imputar_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_pago_saldo_sin_imputar_en_pago"))
        v_fk_id_pago_con_saldo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago_con_saldo"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_imp_pago_saldo_sin_imputar_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_pago_saldo_sin_imputar_en_pago"))
        v_des_pago_saldo_sin_imputar_en_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_pago_saldo_sin_imputar_en_pago"))
    End Sub

    Public Function getfk_id_pago_con_saldo() As Long
        getfk_id_pago_con_saldo = CLng(v_fk_id_pago_con_saldo)
    End Function

    Public Function getid_pago_saldo_sin_imputar_en_pago() As Long
        getid_pago_saldo_sin_imputar_en_pago = CLng(v_id_pago_saldo_sin_imputar_en_pago)
    End Function

    Public Function getfk_id_pago() As Long
        getfk_id_pago = CLng(v_fk_id_pago)
    End Function

    Public Function getdes_pago_saldo_sin_imputar_en_pago() As String
        getdes_pago_saldo_sin_imputar_en_pago = v_des_pago_saldo_sin_imputar_en_pago
    End Function

    ''' <summary>
    ''' Deletes every row whose fk_id_pago equals idpago, which may be zero, one or many rows. The
    ''' Long is written straight into the WHERE clause.
    ''' </summary>
    Public Function eliminarPago_Saldo_Sin_Imputar_En_Pago_x_idPago(ByVal idpago As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM pagos_saldos_sin_imputar_en_pago "
        query += "WHERE (fk_id_pago = " & idpago & ") "
        eliminarPago_Saldo_Sin_Imputar_En_Pago_x_idPago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Works like the delete by pago but matches on fk_id_pago_con_saldo, so it removes the rows
    ''' that draw on one pago_con_saldo.
    ''' </summary>
    Public Function eliminarPago_Saldo_Sin_Imputar_En_Pago_x_idPagoConSaldo(ByVal idPAGOCONSALDO As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE "
        query += "FROM pagos_saldos_sin_imputar_en_pago "
        query += "WHERE (fk_id_pago_con_saldo = " & idPAGOCONSALDO & ") "
        eliminarPago_Saldo_Sin_Imputar_En_Pago_x_idPagoConSaldo = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
