''' <summary>
''' Holds one cash bank-deposit record in string fields and moves it to and from the
''' Efectivo_Deposito_Bancario table. Callers clear the fields with nuevoEfectivo_Deposito_Bancario,
''' fill them through the set methods and then call guardarEfectivo_Deposito_Bancario, which
''' converts the amounts and currency id and inserts a row. getEfectivo_Deposito_Bancario instead
''' loads one row into the same fields that the get methods return, joined to Monedas for the
''' currency description. Every database method first replaces conPostgreSQL with a new connection
''' object, opens it, runs one statement and closes it, so no connection stays open between calls.
''' </summary>
Public Class clsEfectivo_Deposito_Bancario

    Dim util As New clsUtilidades
    Dim MensajedeError As String
    Dim query As String
    ''' <summary>
    ''' Every value is kept as a string, including amounts and ids. Conversion to numbers happens
    ''' only when the INSERT is built or in the Long getter, so an empty or non-numeric string fails
    ''' there, not when it is set.
    ''' </summary>
    Dim v_id_efectivo_deposito_bancario, v_imp_efectivo_deposito_bancario, v_imp_equivalente_peso, v_nro_efectivo_deposito_bancario, v_obs_efectivo_deposito_bancario As String
    Dim v_fec_efectivo_deposito_bancario As String
    Dim v_fk_id_moneda, v_des_moneda As String

    ''' <summary>
    ''' Resets every field except v_des_moneda to an empty string. Saving straight after this,
    ''' without calling the amount and currency setters, makes the CType conversions in
    ''' guardarEfectivo_Deposito_Bancario throw, because an empty string cannot convert to Double or
    ''' Long.
    ''' </summary>
    Public Sub nuevoEfectivo_Deposito_Bancario()
        v_id_efectivo_deposito_bancario = ""
        v_imp_efectivo_deposito_bancario = ""
        v_imp_equivalente_peso = ""
        v_fk_id_moneda = ""
        v_nro_efectivo_deposito_bancario = ""
        v_obs_efectivo_deposito_bancario = ""
        v_fec_efectivo_deposito_bancario = ""
    End Sub

    ''' <summary>
    ''' Returns the Boolean from conPostgreSQL.insercion. The id column is not in the column list,
    ''' and the id is not read back by this method.
    ''' </summary>
    Function guardarEfectivo_Deposito_Bancario() As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' The connection is opened before the query is built, so this Try/Finally still closes it
        ' when one of the conversions below throws.
        Try
        'armo la sentencia sql si no hay errores
        query = "INSERT INTO Efectivo_Deposito_Bancario "
        query = query & "(imp_efectivo_deposito_bancario, "
        query = query & "fec_efectivo_deposito_bancario, "
        query = query & "nro_efectivo_deposito_bancario, "
        query = query & "obs_efectivo_deposito_bancario, "
        query = query & "imp_equivalente_peso, "
        query = query & "fk_id_moneda) "
        ' CType parses the amount with the current culture, and ToString writes it back with
        ' InvariantCulture, so the SQL always gets a period as the decimal separator. For example,
        ' under a comma-decimal culture the string 1234,5 becomes the literal 1234.5.
        query = query & "VALUES (" & CType(v_imp_efectivo_deposito_bancario, Double).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "'" & v_fec_efectivo_deposito_bancario & "', "
        ' Single quotes in the free-text fields are doubled so that the text stays inside its SQL
        ' string literal; for example, a'b is sent as 'a''b'.
        query = query & "'" & Replace(v_nro_efectivo_deposito_bancario, "'", "''") & "', "
        query = query & "'" & Replace(v_obs_efectivo_deposito_bancario, "'", "''") & "', "
        query = query & CType(v_imp_equivalente_peso, Double).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & CType(v_fk_id_moneda, Long) & ") "
        Dim estado As Boolean = conPostgreSQL.insercion(query)
        Return estado
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setobs_efectivo_deposito_bancario(ByVal obs_efectivo_deposito_bancario As String)
        v_obs_efectivo_deposito_bancario = obs_efectivo_deposito_bancario
    End Sub

    Public Sub setnro_efectivo_deposito_bancario(ByVal nro_efectivo_deposito_bancario As String)
        v_nro_efectivo_deposito_bancario = nro_efectivo_deposito_bancario
    End Sub

    Public Sub setfec_efectivo_deposito_bancario(ByVal fec_efectivo_deposito_bancario As String)
        ' CDate parses the incoming text with the current culture, and Format rewrites it as
        ' yyyy-MM-dd HH:mm:ss, so the value quoted in the INSERT has a fixed layout whatever the
        ' input format was. Text that is not a date makes CDate throw here rather than at save
        ' time.
        v_fec_efectivo_deposito_bancario = Format(CDate(fec_efectivo_deposito_bancario), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setimp_efectivo_deposito_bancario(ByVal imp_efectivo_deposito_bancario As String)
        v_imp_efectivo_deposito_bancario = imp_efectivo_deposito_bancario
    End Sub

    Public Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub

    Public Sub setimp_equivalente_peso(ByVal imp_equivalente_peso As String)
        v_imp_equivalente_peso = imp_equivalente_peso
    End Sub

    ''' <summary>
    ''' Loads the row with the given id into the fields. Because of the inner join with Monedas, a
    ''' row whose fk_id_moneda has no matching currency is not returned.
    ''' </summary>
    Public Sub getEfectivo_Deposito_Bancario(ByVal id_Efectivo_Deposito_Bancario As Long)
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "SELECT edb.id_efectivo_deposito_bancario, "
        query = query & "edb.imp_efectivo_deposito_bancario, "
        query = query & "edb.fec_efectivo_deposito_bancario, "
        query = query & "edb.nro_efectivo_deposito_bancario, "
        query = query & "edb.obs_efectivo_deposito_bancario, "
        query = query & "edb.imp_equivalente_peso, "
        query = query & "edb.fk_id_moneda, "
        query = query & "m.des_moneda "
        query = query & "FROM Efectivo_Deposito_Bancario AS edb, "
        query = query & "Monedas AS m "
        query = query & "WHERE edb.fk_id_moneda = m.id_moneda "
        query = query & "AND edb.id_efectivo_deposito_bancario = " & id_Efectivo_Deposito_Bancario & " "
        'establezco la consulta
        Call conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The fields are read from conPostgreSQL after closeConection, from the result that
        ' consultas left there. Numeric columns pass through obtenerNumeroNoNulo, while text
        ' columns and fk_id_moneda pass through obtenerValorNoNulo.
        v_id_efectivo_deposito_bancario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_efectivo_deposito_bancario"))
        v_imp_efectivo_deposito_bancario = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_efectivo_deposito_bancario"))
        v_nro_efectivo_deposito_bancario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_efectivo_deposito_bancario"))
        v_fec_efectivo_deposito_bancario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_efectivo_deposito_bancario"))
        v_obs_efectivo_deposito_bancario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_efectivo_deposito_bancario"))
        v_imp_equivalente_peso = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_equivalente_peso"))
        v_fk_id_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        ' v_des_moneda is set only here, so getdes_moneda returns Nothing until a row has been
        ' loaded.
        v_des_moneda = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_moneda"))


    End Sub

    ''' <summary>
    ''' After nuevoEfectivo_Deposito_Bancario the id field is empty, and CType to Long throws.
    ''' </summary>
    Public Function getid_efectivo_deposito_bancario() As Long
        Return CType(v_id_efectivo_deposito_bancario, Long)
    End Function

    Public Function getfec_efectivo_deposito_bancario() As String
        Return v_fec_efectivo_deposito_bancario
    End Function

    Public Function getobs_efectivo_deposito_bancario() As String
        Return v_obs_efectivo_deposito_bancario
    End Function

    Public Function getnro_efectivo_deposito_bancario() As String
        Return v_nro_efectivo_deposito_bancario
    End Function

    Public Function getimp_efectivo_deposito_bancario() As String
        Return v_imp_efectivo_deposito_bancario
    End Function

    Public Function getimp_equivalente_peso() As String
        Return v_imp_equivalente_peso
    End Function

    Public Function getdes_moneda() As String
        Return v_des_moneda
    End Function

    Public Function getfk_id_moneda() As String
        Return v_fk_id_moneda
    End Function

    ''' <summary>
    ''' Deletes by the row's own id only. Rows in Efectivo_Deposito_Bancario_en_Pagos that point to
    ''' this id are not touched here.
    ''' </summary>
    Function eliminarEfectivo_Deposito_Bancario(ByVal id_Efectivo_Deposito_Bancario As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        'armo la sentencia sql
        query = "DELETE "
        query = query & "FROM Efectivo_Deposito_Bancario "
        query = query & "WHERE (id_efectivo_deposito_bancario = " & id_Efectivo_Deposito_Bancario & ") "
        Dim estado As Boolean = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

End Class
