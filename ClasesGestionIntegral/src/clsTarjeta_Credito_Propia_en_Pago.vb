' Holds one own-credit-card line of a payment in string fields, filled by the setters or by
' loading a row by id. It writes the line with an INSERT or removes lines by card or by payment.
' nuevotarjeta_credito_propia_en_pago clears every field, so payment, cash box, card and amount
' must all be set before guardarTarjeta_Credito_Propia_en_Pago, whose CLng and CDbl conversions
' throw on empty text. Each database method builds its own conPostgreSQL, runs one statement and
' closes it.
Imports ClasesConexionGestionIntegral

Public Class clsTarjeta_Credito_Propia_en_Pago

    Private util As New clsUtilidades

    Private MensajedeError As String

    Private query As String

    ''' <summary>
    ''' Values are kept as strings whatever their column type. The Long getters convert them
    ''' implicitly, so they throw while a field is still empty.
    ''' </summary>
    Private v_id_tarjeta_credito_propia_en_pago As String
    Private v_fk_id_pago As String
    Private v_fk_id_tarjeta_credito_propia As String
    Private v_fk_id_caja As String
    Private v_imp_tarjeta_credito_propia_en_pago As String
    Private v_cbte_tarjeta_credito_propia_en_pago As String
    Private v_obs_tarjeta_credito_propia_en_pago As String

    Public Sub nuevotarjeta_credito_propia_en_pago()
        v_id_tarjeta_credito_propia_en_pago = ""
        v_fk_id_tarjeta_credito_propia = ""
        v_fk_id_pago = ""
        v_fk_id_caja = ""
        v_imp_tarjeta_credito_propia_en_pago = ""
        v_cbte_tarjeta_credito_propia_en_pago = ""
        v_obs_tarjeta_credito_propia_en_pago = ""
    End Sub

    ''' <summary>
    ''' The id column is left out of the INSERT, so its value comes from the table. The Boolean
    ''' returned is whatever conPostgreSQL.insercion reports.
    ''' </summary>
    Public Function guardarTarjeta_Credito_Propia_en_Pago() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "INSERT INTO Tarjetas_Creditos_Propias_en_Pagos " & _
                "(fk_id_pago, " & _
                "fk_id_caja, " & _
                "cbte_tarjeta_credito_propia_en_pago, " & _
                "obs_tarjeta_credito_propia_en_pago, " & _
                "imp_tarjeta_credito_propia_en_pago, " & _
                "fk_id_tarjeta_credito_propia) " & _
                "VALUES (" & CLng(v_fk_id_pago) & ", "
        query &= CLng(v_fk_id_caja) & ", "
        ' Doubling single quotes keeps receipt and note text inside its SQL literal: 12'A is
        ' written as '12''A'.
        query &= "'" & Replace(v_cbte_tarjeta_credito_propia_en_pago, "'", "''") & "', "
        query &= "'" & Replace(v_obs_tarjeta_credito_propia_en_pago, "'", "''") & "', "
        ' CDbl parses the amount in the current culture, and the invariant ToString writes it with
        ' a dot. So "1234,5" read under a comma-decimal culture goes into the SQL as 1234.5.
        query &= CDbl(v_imp_tarjeta_credito_propia_en_pago).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CLng(v_fk_id_tarjeta_credito_propia) & ") "
        guardarTarjeta_Credito_Propia_en_Pago = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setfk_id_tarjeta_credito_propia(ByVal fk_id_tarjeta_credito_propia As String)
        v_fk_id_tarjeta_credito_propia = fk_id_tarjeta_credito_propia
    End Sub
    Public Sub setfk_id_pago(ByVal fk_id_pago As String)
        v_fk_id_pago = fk_id_pago
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Sub setimp_tarjeta_credito_propia_en_pago(ByVal imp_tarjeta_credito_propia_en_pago As String)
        v_imp_tarjeta_credito_propia_en_pago = imp_tarjeta_credito_propia_en_pago
    End Sub
    Public Sub setcbte_tarjeta_credito_propia_en_pago(ByVal cbte_tarjeta_credito_propia_en_pago As String)
        v_cbte_tarjeta_credito_propia_en_pago = cbte_tarjeta_credito_propia_en_pago
    End Sub
    Public Sub setobs_tarjeta_credito_propia_en_pago(ByVal obs_tarjeta_credito_propia_en_pago As String)
        v_obs_tarjeta_credito_propia_en_pago = obs_tarjeta_credito_propia_en_pago
    End Sub
    Public Function getfk_id_caja() As Long
        Return v_fk_id_caja
    End Function

    ''' <summary>
    ''' Loads one line by its id and copies every column into the fields, all ending up as strings.
    ''' The connection is closed first, and the values are read afterwards from the result kept in
    ''' conPostgreSQL. The id and amount pass through obtenerNumeroNoNulo, the rest through
    ''' obtenerValorNoNulo.
    ''' </summary>
    Public Sub getTarjeta_Credito_Propia_en_Pago(ByVal id_tarjeta_credito_propia_en_pago As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcpp.id_tarjeta_credito_propia_en_pago, " & _
                "tcpp.fk_id_pago, " & _
                "tcpp.fk_id_caja, " & _
                "tcpp.fk_id_tarjeta_credito_propia, " & _
                "tcpp.cbte_tarjeta_credito_propia_en_pago, " & _
                "tcpp.obs_tarjeta_credito_propia_en_pago, " & _
                "tcpp.imp_tarjeta_credito_propia_en_pago " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos AS tcpp " & _
                "WHERE tcpp.id_tarjeta_credito_propia_en_pago = " & id_tarjeta_credito_propia_en_pago & " "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        v_id_tarjeta_credito_propia_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tarjeta_credito_propia_en_pago"))
        v_fk_id_tarjeta_credito_propia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tarjeta_credito_propia"))
        v_imp_tarjeta_credito_propia_en_pago = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_tarjeta_credito_propia_en_pago"))
        v_cbte_tarjeta_credito_propia_en_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbte_tarjeta_credito_propia_en_pago"))
        v_obs_tarjeta_credito_propia_en_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_tarjeta_credito_propia_en_pago"))
        v_fk_id_pago = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_pago"))
        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

    End Sub

    Public Function getfk_id_tarjeta_credito_propia() As Long
        Return v_fk_id_tarjeta_credito_propia
    End Function
    Public Function getimp_tarjeta_credito_propia_en_pago() As String
        Return v_imp_tarjeta_credito_propia_en_pago
    End Function
    Public Function getcbte_tarjeta_credito_propia_en_pago() As String
        Return v_cbte_tarjeta_credito_propia_en_pago
    End Function
    Public Function getobs_tarjeta_credito_propia_en_pago() As String
        Return v_obs_tarjeta_credito_propia_en_pago
    End Function
    Public Function getid_tarjeta_credito_propia_en_pago() As Long
        Return v_id_tarjeta_credito_propia_en_pago
    End Function
    Public Function getfk_id_pago() As Long
        Return v_fk_id_pago
    End Function

    ''' <summary>
    ''' Deletes by card id, not by line id, so every payment line that used this card is removed,
    ''' across all payments.
    ''' </summary>
    Public Function eliminarTarjeta_Credito_Propia_en_Pago(ByVal fk_id_tarjeta_credito_propia As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos " & _
                "WHERE (fk_id_tarjeta_credito_propia = " & fk_id_tarjeta_credito_propia & ") "
        eliminarTarjeta_Credito_Propia_en_Pago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Removes all card lines of one payment in a single statement.
    ''' </summary>
    Public Function eliminarTarjeta_Credito_Propia_en_Pago_x_idPago(ByVal fk_id_pago As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "DELETE " & _
                "FROM Tarjetas_Creditos_Propias_en_Pagos " & _
                "WHERE (fk_id_pago = " & fk_id_pago & ") "
        eliminarTarjeta_Credito_Propia_en_Pago_x_idPago = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
