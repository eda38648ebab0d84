' Keeps one cash deposit to a bank account as a set of string fields and moves it to and from the
' depositos_efectivo_a_cuentas_bancarias table through SQL text built by concatenation. Callers
' fill the fields with the set methods (or nuevo... to blank them) and then call guardar or
' actualizar, while getDeposito... loads one row plus its account, bank, cash box and operator
' descriptions for the get methods. Every database method assigns a new clsConectarPostgreSQL to
' conPostgreSQL, opens it, runs one statement and closes it, so no connection outlives a call. The
' existe... checks guard against duplicate deposit numbers per account and leave a message in
' MensajedeError when they find one.
Imports ClasesConexionGestionIntegral

Public Class clsDeposito_Efectivo_a_Cuenta_Bancaria

    ''' <summary>
    ''' Supplies the null-handling helpers used when reading columns back in getDeposito... and the
    ''' existe... checks.
    ''' </summary>
    Private util As New clsUtilidades
    ''' <summary>
    ''' Written only by the two existe... checks when they find a duplicate, and cleared only by
    ''' limpiarMensajedeError, so it keeps the last duplicate message until cleared.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text of the last statement built, since every database method overwrites it
    ''' from scratch.
    ''' </summary>
    Private query As String

    Private v_id_deposito_efectivo_a_cuenta_bancaria As String
    Private v_nro_deposito_efectivo_a_cuenta_bancaria As String
    Private v_obs_deposito_efectivo_a_cuenta_bancaria As String

    Private v_fk_id_cuenta_bancaria As String
    ''' <summary>
    ''' Stored as yyyy-MM-dd text by the setter, so it can be placed inside quotes in the SQL
    ''' directly.
    ''' </summary>
    Private v_fec_deposito_efectivo_a_cuenta_bancaria As String
    Private v_fec_visado_deposito_efectivo_a_cuenta_bancaria As String
    Private v_imp_deposito_efectivo_a_cuenta_bancaria As String


    Private v_fk_id_operario As String
    Private v_des_operario As String


    ''' <summary>
    ''' This and the description fields below are filled only by getDeposito... and are never
    ''' written to the table.
    ''' </summary>
    Private v_tipo_cuenta_bancaria As String
    Private v_des_banco As String
    Private v_nro_cuenta_bancaria As String

    Private v_fk_id_caja As String
    Private v_des_caja As String

    ''' <summary>
    ''' Blanks the values that guardar and the updates use, but keeps the bank, account number,
    ''' account type, cash box and operator descriptions from any earlier load. After this call the
    ''' ids and amount are empty strings, and guardar's conversions to Long and Double fail on an
    ''' empty string, so their setters must run before saving.
    ''' </summary>
    Public Sub nuevoDeposito_Efectivo_a_Cuenta_Bancaria()
        v_obs_deposito_efectivo_a_cuenta_bancaria = ""
        v_id_deposito_efectivo_a_cuenta_bancaria = ""
        v_nro_deposito_efectivo_a_cuenta_bancaria = ""
        v_fec_deposito_efectivo_a_cuenta_bancaria = ""
        v_fk_id_cuenta_bancaria = ""
        v_imp_deposito_efectivo_a_cuenta_bancaria = ""


        v_fk_id_operario = ""
        v_fk_id_caja = ""
        v_fec_visado_deposito_efectivo_a_cuenta_bancaria = ""

    End Sub

    ''' <summary>
    ''' Inserts the fields as a new row and returns what conPostgreSQL.insercion reports. The visado
    ''' date is not part of the insert, so it is set afterwards with actualizarFechaVisado.
    ''' </summary>
    Public Function guardarDeposito_Efectivo_a_Cuenta_Bancaria() As Boolean

        query = "INSERT INTO depositos_efectivo_a_cuentas_bancarias "

        query = query & "(nro_deposito_efectivo_a_cuenta_bancaria, "
        query = query & "obs_deposito_efectivo_a_cuenta_bancaria, "
        query = query & "fec_deposito_efectivo_a_cuenta_bancaria, "
        query = query & "fk_id_cuenta_bancaria, "
        query = query & "fk_id_caja, "
        query = query & "fk_id_operario, "
        query = query & "imp_deposito_efectivo_a_cuenta_bancaria) "

        ' Single quotes in free text are doubled so they stay inside the SQL string literal, e.g.
        ' O'Brien becomes 'O''Brien'.
        query = query & "VALUES ('" & Replace(v_nro_deposito_efectivo_a_cuenta_bancaria, "'", "''") & "', "
        query = query & "'" & Replace(v_obs_deposito_efectivo_a_cuenta_bancaria, "'", "''") & "', "
        ' Not escaped, since the setter already reduced it to a yyyy-MM-dd date.
        query = query & "'" & v_fec_deposito_efectivo_a_cuenta_bancaria & "', "
        ' The ids go through Long conversion, so only numeric text reaches the SQL, and
        ' non-numeric text raises an exception before any connection is opened.
        query = query & CType(v_fk_id_cuenta_bancaria, Long) & ", "

        query = query & CType(v_fk_id_caja, Long) & ", "
        query = query & CType(v_fk_id_operario, Long) & ", "
        ' The amount is parsed with the current culture and written with the invariant one, so the
        ' SQL always gets a dot as the decimal mark. For example, text 1234,5 read under a
        ' comma-decimal culture becomes 1234.5 in the statement.
        query = query & CType(v_imp_deposito_efectivo_a_cuenta_bancaria, Double).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "


        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        Dim resInsercion As Boolean = conPostgreSQL.insercion(query)
        conPostgreSQL.closeConection()
        Return resInsercion

    End Function

    ''' <summary>
    ''' Rewrites only the deposit number and date of the given row. Observations, account, cash box,
    ''' operator and amount stay as stored, whatever the fields hold.
    ''' </summary>
    Public Function actualizarDeposito_Efectivo_a_Cuenta_Bancaria(ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        query = "UPDATE depositos_efectivo_a_cuentas_bancarias "

        query = query & "SET nro_deposito_efectivo_a_cuenta_bancaria = '" & Replace(v_nro_deposito_efectivo_a_cuenta_bancaria, "'", "''") & "', "
        query = query & "fec_deposito_efectivo_a_cuenta_bancaria = '" & v_fec_deposito_efectivo_a_cuenta_bancaria & "' "


        query = query & "WHERE (id_deposito_efectivo_a_cuenta_bancaria = " & idDeposito_Efectivo_a_Cuenta_Bancaria & ")"
        Dim resActualizacion As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resActualizacion
    End Function

    ''' <summary>
    ''' Writes the visado date from the field, which must have been set with its setter first. Set
    ''' to Null it means unverified, as existe..._NoVisado tests.
    ''' </summary>
    Public Function actualizarFechaVisado(ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        query = "UPDATE depositos_efectivo_a_cuentas_bancarias  "

        query = query & "SET fec_visado_deposito_efectivo_a_cuenta_bancaria = '" & v_fec_visado_deposito_efectivo_a_cuenta_bancaria & "' "

        query = query & "WHERE (id_deposito_efectivo_a_cuenta_bancaria = " & idDeposito_Efectivo_a_Cuenta_Bancaria & ")"
        Dim resActualizacion As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resActualizacion
    End Function

    ''' <summary>
    ''' Clears the visado date in the database only. The in-memory field keeps its last value.
    ''' </summary>
    Public Function actualizarFechaVisadoANull(ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()

        conPostgreSQL.openConection("")

        query = "UPDATE depositos_efectivo_a_cuentas_bancarias  "

        query = query & "SET fec_visado_deposito_efectivo_a_cuenta_bancaria = Null "

        query = query & "WHERE (id_deposito_efectivo_a_cuenta_bancaria = " & idDeposito_Efectivo_a_Cuenta_Bancaria & ")"
        Dim resActualizacion As Boolean = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return resActualizacion
    End Function

    ''' <summary>
    ''' True only when the row exists and its visado date is still NULL. A missing id and an
    ''' already-visado row both give False.
    ''' </summary>
    Public Function existeDeposito_Efectivo_a_Cuenta_Bancaria_NoVisado(ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT id_deposito_efectivo_a_cuenta_bancaria "
        query = query & "FROM depositos_efectivo_a_cuentas_bancarias "
        query = query & "WHERE (id_deposito_efectivo_a_cuenta_bancaria = " & idDeposito_Efectivo_a_Cuenta_Bancaria & ") "
        query = query & "AND (fec_visado_deposito_efectivo_a_cuenta_bancaria IS NULL) "
        ' The result is kept inside conPostgreSQL, and estaVacio is read from it before the
        ' connection is closed.
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If
        conPostgreSQL.closeConection()
        Return True
    End Function
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setobs_deposito_efectivo_a_cuenta_bancaria(ByVal obs_deposito_efectivo_a_cuenta_bancaria As String)
        v_obs_deposito_efectivo_a_cuenta_bancaria = obs_deposito_efectivo_a_cuenta_bancaria
    End Sub

    Public Sub setnro_deposito_efectivo_a_cuenta_bancaria(ByVal nro_deposito_efectivo_a_cuenta_bancaria As String)
        v_nro_deposito_efectivo_a_cuenta_bancaria = nro_deposito_efectivo_a_cuenta_bancaria
    End Sub

    Public Sub setfec_deposito_efectivo_a_cuenta_bancaria(ByVal fec_deposito_efectivo_a_cuenta_bancaria As String)
        ' CDate parses the text with the current culture and Format turns it into yyyy-MM-dd, e.g.
        ' 31/12/2023 under a day-first culture becomes 2023-12-31. Text that is not a date raises
        ' an exception here, not at save time.
        v_fec_deposito_efectivo_a_cuenta_bancaria = Format(CDate(fec_deposito_efectivo_a_cuenta_bancaria), "yyyy-MM-dd")
    End Sub

    Public Sub setfk_id_cuenta_bancaria(ByVal fk_id_cuenta_bancaria As String)
        v_fk_id_cuenta_bancaria = fk_id_cuenta_bancaria
    End Sub
    Public Sub setfk_id_caja(ByVal fk_id_caja As String)
        v_fk_id_caja = fk_id_caja
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Sub setimp_deposito_efectivo_a_cuenta_bancaria(ByVal imp_deposito_efectivo_a_cuenta_bancaria As String)
        v_imp_deposito_efectivo_a_cuenta_bancaria = imp_deposito_efectivo_a_cuenta_bancaria
    End Sub
    Public Sub setfec_visado_deposito_efectivo_a_cuenta_bancaria(ByVal fec_visado_deposito_efectivo_a_cuenta_bancaria As String)
        v_fec_visado_deposito_efectivo_a_cuenta_bancaria = Format(CDate(fec_visado_deposito_efectivo_a_cuenta_bancaria), "yyyy-MM-dd")
    End Sub


    ''' <summary>
    ''' Loads the deposit with the given id into every field, including the descriptions. Nothing is
    ''' returned, and no check is made for a missing row before the fields are read.
    ''' </summary>
    Public Sub getDeposito_Efectivo_a_Cuenta_Bancaria(ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long)

        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "decb.id_deposito_efectivo_a_cuenta_bancaria, "
        query = query & "decb.nro_deposito_efectivo_a_cuenta_bancaria, "

        query = query & "decb.obs_deposito_efectivo_a_cuenta_bancaria, "

        query = query & "decb.fec_deposito_efectivo_a_cuenta_bancaria, "
        query = query & "decb.fk_id_cuenta_bancaria, "
        query = query & "cb.nro_cuenta_bancaria, "
        query = query & "cb.tipo_cuenta_bancaria, "
        query = query & "b.des_banco, "

        query = query & "decb.fk_id_caja, "

        query = query & "decb.fk_id_operario, "
        query = query & "c.des_caja, "
        query = query & "o.des_operario, "

        query = query & "decb.fec_visado_deposito_efectivo_a_cuenta_bancaria, "
        query = query & "decb.imp_deposito_efectivo_a_cuenta_bancaria "

        ' An inner join written in the WHERE clause. The deposit is found only if its account,
        ' that account's bank, its cash box and its operator all exist, otherwise the result is
        ' empty.
        query = query & "FROM depositos_efectivo_a_cuentas_bancarias AS decb, "
        query = query & "Cajas AS c, "

        query = query & "Operarios AS o, "

        query = query & "Cuentas_Bancarias AS cb, "
        query = query & "Bancos AS b "

        query = query & "WHERE decb.fk_id_cuenta_bancaria = cb.id_cuenta_bancaria "
        query = query & "AND cb.fk_id_banco = b.id_banco "

        query = query & "AND decb.fk_id_caja = c.id_caja "

        query = query & "AND decb.fk_id_operario = o.id_operario "
        query = query & "AND decb.id_deposito_efectivo_a_cuenta_bancaria = " & idDeposito_Efectivo_a_Cuenta_Bancaria & " "

        conPostgreSQL.consultas(query)
        ' The connection is closed before the columns are read, so getCampo works from the result
        ' that conPostgreSQL already holds.
        conPostgreSQL.closeConection()

        ' The id goes through the numeric helper while every other column goes through the value
        ' helper. The visado date comes back as whatever text the driver gives, not in the
        ' setter's yyyy-MM-dd form.
        v_id_deposito_efectivo_a_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_deposito_efectivo_a_cuenta_bancaria"))
        v_nro_deposito_efectivo_a_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_deposito_efectivo_a_cuenta_bancaria"))
        v_obs_deposito_efectivo_a_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_deposito_efectivo_a_cuenta_bancaria"))
        v_fec_deposito_efectivo_a_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_deposito_efectivo_a_cuenta_bancaria"))
        v_fk_id_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_bancaria"))

        v_nro_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_cuenta_bancaria"))

        v_fk_id_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_caja"))

        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_fec_visado_deposito_efectivo_a_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_visado_deposito_efectivo_a_cuenta_bancaria"))
        v_imp_deposito_efectivo_a_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_deposito_efectivo_a_cuenta_bancaria"))

        v_tipo_cuenta_bancaria = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_cuenta_bancaria"))

        v_des_banco = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_banco"))

        v_des_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_caja"))

    End Sub

    Public Function getdes_caja() As String
        Return v_des_caja
    End Function

    ''' <summary>
    ''' The string field is converted to Long on return, so it must hold numeric text, as it does
    ''' after getDeposito... or a successful existe... check.
    ''' </summary>
    Public Function getid_deposito_efectivo_a_cuenta_bancaria() As Long
        Return v_id_deposito_efectivo_a_cuenta_bancaria
    End Function

    Public Function getobs_deposito_efectivo_a_cuenta_bancaria() As String
        Return v_obs_deposito_efectivo_a_cuenta_bancaria
    End Function

    Public Function getnro_deposito_efectivo_a_cuenta_bancaria() As String
        Return v_nro_deposito_efectivo_a_cuenta_bancaria
    End Function

    Public Function getfec_deposito_efectivo_a_cuenta_bancaria() As String
        Return v_fec_deposito_efectivo_a_cuenta_bancaria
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
    Public Function gettipo_cuenta_bancaria() As String
        Return v_tipo_cuenta_bancaria
    End Function
    ''' <summary>
    ''' Converted to Double on return, so calling this while the field is still the empty string
    ''' from nuevo... fails.
    ''' </summary>
    Public Function getimp_deposito_efectivo_a_cuenta_bancaria() As Double
        Return v_imp_deposito_efectivo_a_cuenta_bancaria
    End Function
    Public Function getfk_id_caja() As String
        Return v_fk_id_caja
    End Function
    Public Function getfk_id_operario() As String
        Return v_fk_id_operario
    End Function
    Public Function getdes_operario() As String
        Return v_des_operario
    End Function
    Public Function getfec_visado_deposito_efectivo_a_cuenta_bancaria() As String
        Return v_fec_visado_deposito_efectivo_a_cuenta_bancaria
    End Function


    ''' <summary>
    ''' Duplicate check for inserts: a deposit number may repeat across bank accounts but not within
    ''' one. On a match it sets the error message and stores the existing row's id in the id field,
    ''' overwriting any id already loaded.
    ''' </summary>
    Public Function existeDeposito_Efectivo_a_Cuenta_Bancaria(ByVal nro As String, ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT id_deposito_efectivo_a_cuenta_bancaria "
        query = query & "FROM depositos_efectivo_a_cuentas_bancarias "
        query = query & "WHERE (nro_deposito_efectivo_a_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If
        MensajedeError = "El Deposito con este número ya ha sido cargado !"
        ' If the query returns more than one row, getCampo decides which id is taken.
        v_id_deposito_efectivo_a_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_deposito_efectivo_a_cuenta_bancaria"))
        conPostgreSQL.closeConection()
        Return True
    End Function

    ''' <summary>
    ''' Same duplicate check for updates, but it skips the row being edited so that saving a deposit
    ''' with its own unchanged number does not count as a duplicate.
    ''' </summary>
    Public Function existeDeposito_Efectivo_a_Cuenta_Bancaria_Actualizar(ByVal nro As String, ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long, ByVal idCuentaBancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "SELECT id_deposito_efectivo_a_cuenta_bancaria "
        query = query & "FROM depositos_efectivo_a_cuentas_bancarias "
        query = query & "WHERE (nro_deposito_efectivo_a_cuenta_bancaria = '" & Replace(nro, "'", "''") & "') "
        query = query & "AND (fk_id_cuenta_bancaria = " & idCuentaBancaria & ") "
        ' Without this exclusion, the edited row itself would match and every update would be
        ' rejected.
        query = query & "AND (id_deposito_efectivo_a_cuenta_bancaria <> " & idDeposito_Efectivo_a_Cuenta_Bancaria & ") "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        End If
        MensajedeError = "El Deposito con este número ya ha sido cargado !"
        v_id_deposito_efectivo_a_cuenta_bancaria = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_deposito_efectivo_a_cuenta_bancaria"))
        conPostgreSQL.closeConection()
        Return True
    End Function

    ''' <summary>
    ''' Deletes the row by id and returns conPostgreSQL.eliminacion's result. No visado check is
    ''' made here, so callers wanting to protect visado deposits must call existe..._NoVisado first.
    ''' </summary>
    Public Function eliminarDeposito_Efectivo_a_Cuenta_Bancaria(ByVal idDeposito_Efectivo_a_Cuenta_Bancaria As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL()
        conPostgreSQL.openConection("")
        query = "DELETE "

        query = query & "FROM depositos_efectivo_a_cuentas_bancarias "
        query = query & "WHERE (id_deposito_efectivo_a_cuenta_bancaria = " & idDeposito_Efectivo_a_Cuenta_Bancaria & ") "

        Dim resEliminacion As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return resEliminacion
    End Function

End Class
