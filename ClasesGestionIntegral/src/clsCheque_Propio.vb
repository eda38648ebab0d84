' Keeps one own-cheque record in text fields and moves it to and from the Cheques_Propios table.
' Callers fill the fields through the set methods, usually after nuevoCheque_Propio, and then call
' guardarCheque_Propio or actualizarChequePropio. In the other direction, getCheque_Propio loads
' one row, joined with its bank account and bank, into the same fields for the get methods. Each
' database method builds its SQL by string concatenation, assigns a new clsConectarPostgreSQL to
' conPostgreSQL, opens it, runs one statement and closes it. The exist methods are checks a caller
' runs before saving, deleting or stamping the visado date.
Imports ClasesConexionGestionIntegral

Public Class clsCheque_Propio

    ''' <summary>
    ''' Used only to convert the column values returned by getCampo before they are stored in the
    ''' fields.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Only the two duplicate-number checks set this, and neither clears it when nothing is found,
    ''' so call limpiarMensajedeError before a check whose message you will read.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Every method reuses this for its SQL text and starts over by assigning the first fragment.
    ''' </summary>
    Private query As String

    'Propiedades
    Private v_id_cheque_propio As String
    ''' <summary>
    ''' All values are held as text, even where the column is numeric or a date; the getters that
    ''' return Long or Double convert on return, so these fields must hold numeric text before such
    ''' a getter is called.
    ''' </summary>
    Private v_nro_cheque_propio As String
    Private v_fk_id_cuenta_bancaria As String
    Private v_fec_ven_cheque_propio As String
    Private v_fec_ent_cheque_propio As String
    Private v_imp_cheque_propio As String
    ''' <summary>
    ''' This field, v_des_banco and v_nro_cuenta_bancaria are filled only by getCheque_Propio from
    ''' the joined account and bank tables; no setter or write path uses them.
    ''' </summary>
    Private v_tipo_cuenta_bancaria As String
    Private v_des_banco As String
    Private v_fec_visado_cheque_propio As String
    Private v_estado_cheque_propio As String
    Private v_nro_cuenta_bancaria As String
    Private v_tipo_cheque_propio As String

    ''' <summary>
    ''' Resets the fields that guardarCheque_Propio writes, plus the id and the visado date, and
    ''' sets the state to ACTIVO, which a new cheque is inserted with unless setestado_cheque_propio
    ''' runs afterwards; the account number, account type and bank name keep whatever an earlier
    ''' getCheque_Propio loaded.
    ''' </summary>
    Public Sub nuevoCheque_Propio()
        v_tipo_cheque_propio = ""
        v_id_cheque_propio = ""
        v_nro_cheque_propio = ""
        v_fec_ven_cheque_propio = ""
        v_fk_id_cuenta_bancaria = ""
        v_imp_cheque_propio = ""
        v_fec_visado_cheque_propio = ""
        v_fec_ent_cheque_propio = ""
        v_estado_cheque_propio = "ACTIVO"
    End Sub

    Public Function guardarCheque_Propio() As Boolean

        ' The SQL is built before the connection is opened, so a CLng or CDbl failure on a
        ' non-numeric account id or amount throws before any connection exists. Neither
        ' id_cheque_propio nor fec_visado_cheque_propio is in the column list, so neither is
        ' written here.
        query = "INSERT INTO Cheques_Propios "
        query = query & "(nro_cheque_propio, "
        query = query & "fec_ven_cheque_propio, "
        query = query & "fk_id_cuenta_bancaria, "
        query = query & "fec_ent_cheque_propio, "
        query = query & "estado_cheque_propio, "
        query = query & "tipo_cheque_propio, "
        query = query & "imp_cheque_propio) "
        ' Each single quote in a text value is doubled so it stays inside the SQL literal, e.g.
        ' A'1 becomes 'A''1'; the date strings are not escaped because their setters already
        ' rewrote them through CDate and Format.
        query = query & "VALUES ('" & Replace(v_nro_cheque_propio, "'", "''") & "', "
        query = query & "'" & v_fec_ven_cheque_propio & "', "
        query = query & CLng(v_fk_id_cuenta_bancaria) & ", "
        query = query & "'" & v_fec_ent_cheque_propio & "', "
        query = query & "'" & Replace(v_estado_cheque_propio, "'", "''") & "', "
        query = query & "'" & Replace(v_tipo_cheque_propio, "'", "''") & "', "
        ' CDbl parses with the current culture and the result is printed with the invariant
        ' culture, so SQL always gets a dot as decimal separator: under a comma-decimal culture
        ' the text 1234,5 becomes 1234.5 in the query.
        query = query & CDbl(v_imp_cheque_propio).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The Boolean from insercion is passed straight back to the caller.
        guardarCheque_Propio = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Writes the number, type, state and both dates of the cheque whose id is passed in, not of
    ''' v_id_cheque_propio. The bank account, amount and visado date are not in the SET list, so
    ''' setfk_id_cuenta_bancaria and setimp_cheque_propio have no effect on this call.
    ''' </summary>
    Public Function actualizarChequePropio(ByVal idChequePropio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Cheques_Propios "
        query = query & "SET nro_cheque_propio = '" & Replace(v_nro_cheque_propio, "'", "''") & "', "
        query = query & "tipo_cheque_propio = '" & Replace(v_tipo_cheque_propio, "'", "''") & "', "
        query = query & "estado_cheque_propio = '" & Replace(v_estado_cheque_propio, "'", "''") & "', "
        query = query & "fec_ven_cheque_propio = '" & v_fec_ven_cheque_propio & "', "
        query = query & "fec_ent_cheque_propio = '" & v_fec_ent_cheque_propio & "' "
        query = query & "WHERE (id_cheque_propio = " & idChequePropio & ")"

        actualizarChequePropio = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Writes only the visado date, which setfec_visado_cheque_propio stores as yyyy-MM-dd with no
    ''' time part; that setter must run first so the field holds the formatted date.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idChequePropio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Cheques_Propios  "
        query = query & "SET fec_visado_cheque_propio = '" & v_fec_visado_cheque_propio & "' "
        query = query & "WHERE (id_cheque_propio = " & idChequePropio & ")"

        actualizarFechaVisado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Undoes actualizarFechaVisado by storing SQL NULL, which makes the cheque match
    ''' existeChequePropio_NoVisado again.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idChequePropio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Cheques_Propios  "
        query = query & "SET fec_visado_cheque_propio = Null "
        query = query & "WHERE (id_cheque_propio = " & idChequePropio & ")"

        actualizarFechaVisadoANull = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' True only when the cheque exists and has no visado date; a missing id and an already visado
    ''' cheque both give False.
    ''' </summary>
    Public Function existeChequePropio_NoVisado(ByVal idChequePropio As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cp.id_cheque_propio "
        query = query & "FROM Cheques_Propios AS cp "
        query = query & "WHERE (cp.id_cheque_propio = " & idChequePropio & ") "
        query = query & "AND (cp.fec_visado_cheque_propio IS NULL) "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeChequePropio_NoVisado = False
        Else
            existeChequePropio_NoVisado = True
        End If

        conPostgreSQL.closeConection()
    End Function

    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setnro_cheque_propio(ByVal nro_cheque_propio As String)
        v_nro_cheque_propio = nro_cheque_propio
    End Sub

    Public Sub setfec_ven_cheque_propio(ByVal fec_ven_cheque_propio As String)
        ' CDate parses the caller's text in the current culture and Format rewrites it as
        ' yyyy-MM-dd HH:mm:ss, the form that the INSERT and UPDATE place between quotes; text that
        ' CDate cannot parse throws here, before any SQL is built.
        v_fec_ven_cheque_propio = Format(CDate(fec_ven_cheque_propio), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_cuenta_bancaria(ByVal fk_id_cuenta_bancaria As String)
        v_fk_id_cuenta_bancaria = fk_id_cuenta_bancaria
    End Sub

    Public Sub settipo_cheque_propio(ByVal tipo_cheque_propio As String)
        v_tipo_cheque_propio = tipo_cheque_propio
    End Sub

    Public Sub setimp_cheque_propio(ByVal imp_cheque_propio As String)
        v_imp_cheque_propio = imp_cheque_propio
    End Sub

    Public Sub setfec_ent_cheque_propio(ByVal fec_ent_cheque_propio As String)
        v_fec_ent_cheque_propio = Format(CDate(fec_ent_cheque_propio), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setestado_cheque_propio(ByVal estado_cheque_propio As String)
        v_estado_cheque_propio = estado_cheque_propio
    End Sub

    Public Sub setfec_visado_cheque_propio(ByVal fec_visado_cheque_propio As String)
        ' Unlike the other two date setters, this one keeps only the date part, yyyy-MM-dd.
        v_fec_visado_cheque_propio = Format(CDate(fec_visado_cheque_propio), "yyyy-MM-dd")
    End Sub


    ''' <summary>
    ''' Loads one cheque by id together with its account number, account type and bank name through
    ''' inner joins on account and bank, so a cheque whose account or bank row is missing yields no
    ''' row; the method does not report whether a row was found.
    ''' </summary>
    Public Sub getCheque_Propio(ByVal idCheque_Propio As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "cp.id_cheque_propio, "
        query = query & "cp.nro_cheque_propio, "
        query = query & "cp.fec_ven_cheque_propio, "
        query = query & "cp.fk_id_cuenta_bancaria, "
        query = query & "cb.nro_cuenta_bancaria, "
        query = query & "cp.fec_visado_cheque_propio, "
        query = query & "cb.tipo_cuenta_bancaria, "
        query = query & "cp.estado_cheque_propio, "
        query = query & "b.des_banco, "
        query = query & "cp.fec_ent_cheque_propio, "
        query = query & "cp.tipo_cheque_propio, "
        query = query & "cp.imp_cheque_propio "
        query = query & "FROM Cheques_Propios AS cp, "
        query = query & "Cuentas_Bancarias AS cb, "
        query = query & "Bancos AS b "
        query = query & "WHERE cp.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "
        query = query & "AND cp.id_cheque_propio = " & idCheque_Propio & " "

        conPostgreSQL.consultas(query)
        ' getCampo is called only after closeConection, on the same conPostgreSQL object that ran
        ' consultas.
        conPostgreSQL.closeConection()

        v_id_cheque_propio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio"))
        v_nro_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cheque_propio"))
        v_fec_ven_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ven_cheque_propio"))
        v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))
        v_nro_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cuenta_bancaria"))
        v_fec_ent_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ent_cheque_propio"))
        v_fec_visado_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_cheque_propio"))
        v_imp_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_cheque_propio"))
        v_tipo_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cuenta_bancaria"))
        v_tipo_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cheque_propio"))
        v_estado_cheque_propio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_cheque_propio"))
        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))


    End Sub

    ''' <summary>
    ''' The stored text is converted to Long on return, so this works only when the field holds
    ''' numeric text.
    ''' </summary>
    Public Function getid_cheque_propio() As Long
        Return v_id_cheque_propio
    End Function

    Public Function getnro_cheque_propio() As String
        Return v_nro_cheque_propio
    End Function

    Public Function getfec_ven_cheque_propio() As String
        Return v_fec_ven_cheque_propio
    End Function

    Public Function getfk_id_cuenta_bancaria() As Long
        Return v_fk_id_cuenta_bancaria
    End Function

    Public Function getnro_cuenta_bancaria() As String
        Return v_nro_cuenta_bancaria
    End Function

    Public Function getdes_banco() As String
        Return v_des_banco
    End Function

    Public Function gettipo_cheque_propio() As String
        Return v_tipo_cheque_propio
    End Function

    Public Function gettipo_cuenta_bancaria() As String
        Return v_tipo_cuenta_bancaria
    End Function

    ''' <summary>
    ''' The stored text is converted to Double using the current culture's number format.
    ''' </summary>
    Public Function getimp_cheque_propio() As Double
        Return v_imp_cheque_propio
    End Function

    Public Function getfec_ent_cheque_propio() As String
        Return v_fec_ent_cheque_propio
    End Function

    Public Function getestado_cheque_propio() As String
        Return v_estado_cheque_propio
    End Function

    Public Function getfec_visado_cheque_propio() As String
        Return v_fec_visado_cheque_propio
    End Function

    ''' <summary>
    ''' Duplicate check before inserting: a cheque number may repeat across accounts but not within
    ''' one account. On a match it sets MensajedeError and copies the id from getCampo into
    ''' v_id_cheque_propio, which getid_cheque_propio then returns.
    ''' </summary>
    Public Function existeCheque_Propio(ByVal nro As String, ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cp.id_cheque_propio "
        query = query & "FROM Cheques_Propios AS cp "
        query = query & "WHERE (cp.nro_cheque_propio = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCheque_Propio = False
        Else
            MensajedeError = "El cheque con este número ya ha sido cargado !"
            v_id_cheque_propio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio"))
            existeCheque_Propio = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one cheque points at the account.
    ''' </summary>
    Public Function existeCheque_Propio_de_Cuenta_Bancaria(ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cp.id_cheque_propio "
        query = query & "FROM Cheques_Propios AS cp "
        query = query & "WHERE (cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCheque_Propio_de_Cuenta_Bancaria = False
        Else
            existeCheque_Propio_de_Cuenta_Bancaria = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same check as existeCheque_Propio, for an edit: the cheque being edited is excluded by id,
    ''' so keeping its own number is not a duplicate. E.g. cheque 7 with number 100 in account 3
    ''' passes with nro 100, id 7 and account 3, and fails only if another cheque in account 3
    ''' already has number 100.
    ''' </summary>
    Public Function existeCheque_Propio_Actualizar(ByVal nro As String, ByVal idChequePropio As Long, _
                                                   ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cp.id_cheque_propio "
        query = query & "FROM Cheques_Propios AS cp "
        query = query & "WHERE (cp.nro_cheque_propio = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (cp.fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        query = query & "AND (cp.id_cheque_propio <> " & idChequePropio & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCheque_Propio_Actualizar = False
        Else
            MensajedeError = "El cheque con este número ya ha sido cargado !"
            v_id_cheque_propio = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_cheque_propio"))
            existeCheque_Propio_Actualizar = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The statement touches only Cheques_Propios; link rows in Cheques_Propios_en_Pagos are
    ''' deleted through clsCheque_Propio_en_Pago.eliminarCheque_Propio_en_Pago.
    ''' </summary>
    Public Function eliminarCheque_Propio(ByVal idChequePropio As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Cheques_Propios "
        query = query & "WHERE (id_cheque_propio = " & idChequePropio & ") "

        eliminarCheque_Propio = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Deletes every cheque, in all accounts, that is referenced neither from payment links nor
    ''' from fund-movement links. Under SQL NOT IN rules, a NULL fk_id_cheque_propio in either
    ''' subquery makes the test unknown for every row, so nothing is deleted.
    ''' </summary>
    Public Function eliminarCheque_Propio_sin_enlazar() As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Cheques_Propios "
        query = query & "WHERE id_cheque_propio  "
        query = query & "NOT IN (SELECT fk_id_cheque_propio FROM Cheques_Propios_en_Pagos) "
        query = query & "AND id_cheque_propio  "
        query = query & "NOT IN (SELECT fk_id_cheque_propio FROM Cheques_Propios_en_Movimientos_Fondos) "

        eliminarCheque_Propio_sin_enlazar = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()

    End Function

End Class
