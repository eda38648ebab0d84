''' <summary>
''' Keeps one client current-account adjustment in string fields and moves it to and from the
''' Ajustes_Cuenta_Corriente_Clientes table, creating a new PostgreSQL connection object in each
''' database call. Setters fill the fields, then guardar inserts them as a new row or actualizar
''' rewrites an existing row by id. getAjuste loads one row joined with Clientes, and the getters
''' read the loaded fields back. nuevoAjuste blanks the fields between records, eliminar deletes a
''' row by id, and existeCliente_en_AjustesCtaCte reports whether a client has any adjustment rows.
''' </summary>
Public Class clsAjuste_Cuenta_Corriente_Clientes

    Dim util As New clsUtilidades

    Dim MensajedeError As String

    Dim query As String

    ''' <summary>
    ''' Every value, including ids, amounts and the flag, is held as text and converted only when a
    ''' query is built or a getter returns.
    ''' </summary>
    Dim v_id_ajuste_cuenta_corriente_cliente As String
    Dim v_des_ajuste_cuenta_corriente_cliente As String
    Dim v_fec_ajuste_cuenta_corriente_cliente As String
    Dim v_imp_ajuste_cuenta_corriente_cliente As String
    Dim v_fk_id_cliente As String
    ''' <summary>
    ''' Filled only by getAjuste from the joined Clientes row and never written back to the table.
    ''' </summary>
    Dim v_raz_soc_cliente As String
    Dim v_es_ctacte As String


    ''' <summary>
    ''' The blanks set here cannot be saved, because CLng, CBool and CDbl reject an empty string.
    ''' setfk_id_cliente, setes_ctacte and setimp_ajuste_cuenta_corriente_cliente must therefore be
    ''' called before guardar.
    ''' </summary>
    Public Sub nuevoAjuste_Cuenta_Corriente_Cliente()

        v_id_ajuste_cuenta_corriente_cliente = ""
        v_des_ajuste_cuenta_corriente_cliente = ""
        v_fec_ajuste_cuenta_corriente_cliente = ""
        v_imp_ajuste_cuenta_corriente_cliente = ""
        v_fk_id_cliente = ""
        v_es_ctacte = ""

    End Sub

    ''' <summary>
    ''' Builds the INSERT by concatenation and returns the Boolean from insercion. The id column is
    ''' left out, so the table assigns it.
    ''' </summary>
    Public Function guardarAjuste_Cuenta_Corriente_Cliente() As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "INSERT INTO Ajustes_Cuenta_Corriente_Clientes "
        query &= "(des_ajuste_cuenta_corriente_cliente, "
        query &= "fec_ajuste_cuenta_corriente_cliente, "
        query &= "fk_id_cliente, "
        query &= "es_ctacte, "
        query &= "imp_ajuste_cuenta_corriente_cliente) "
        ' Doubling single quotes keeps the description one SQL literal, so a description such as
        ' it's is written as 'it''s'.
        query &= "VALUES ('" & Replace(v_des_ajuste_cuenta_corriente_cliente, "'", "''") & "', "
        query &= "'" & v_fec_ajuste_cuenta_corriente_cliente & "', "
        query &= CLng(v_fk_id_cliente) & ", "
        ' CBool renders True or False, which PostgreSQL accepts as boolean literals.
        query &= CBool(v_es_ctacte) & ", "
        ' Invariant culture forces a dot separator: an amount of 1234.5 is written as 1234.5 even
        ' where the current culture would show 1234,5.
        query &= CDbl(v_imp_ajuste_cuenta_corriente_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        conPostgreSQL.openConection("")
        guardarAjuste_Cuenta_Corriente_Cliente = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Rewrites the description, date, flag and amount of row idAjuste from the current fields. The
    ''' client id is not in the SET list, so an adjustment always keeps its client.
    ''' </summary>
    Public Function actualizarAjuste_Cuenta_Corriente_Cliente(ByVal idAjuste As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        query = "UPDATE Ajustes_Cuenta_Corriente_Clientes "
        query &= "SET des_ajuste_cuenta_corriente_cliente = '" & Replace(v_des_ajuste_cuenta_corriente_cliente, "'", "''") & "', "
        query &= "fec_ajuste_cuenta_corriente_cliente = '" & v_fec_ajuste_cuenta_corriente_cliente & "', "
        query &= "es_ctacte = " & CBool(v_es_ctacte) & ", "
        query &= "imp_ajuste_cuenta_corriente_cliente = " & CDbl(v_imp_ajuste_cuenta_corriente_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query &= "WHERE (id_ajuste_cuenta_corriente_cliente = " & idAjuste & ")"

        conPostgreSQL.openConection("")
        actualizarAjuste_Cuenta_Corriente_Cliente = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Function

    Public Function getMensajedeError() As String

        getMensajedeError = MensajedeError

    End Function

    Public Sub limpiarMensajedeError()

        MensajedeError = ""

    End Sub

    Public Sub setdes_ajuste_cuenta_corriente_cliente(ByVal des_ajuste_cuenta_corriente_cliente As String)

        v_des_ajuste_cuenta_corriente_cliente = des_ajuste_cuenta_corriente_cliente

    End Sub

    Public Sub setfec_ajuste_cuenta_corriente_cliente(ByVal fec_ajuste_cuenta_corriente_cliente As String)

        ' Normalises any date CDate can parse into the yyyy-MM-dd HH:mm:ss form that the queries
        ' embed as a literal. An unparsable value throws here rather than when the record is
        ' saved.
        v_fec_ajuste_cuenta_corriente_cliente = Format(CDate(fec_ajuste_cuenta_corriente_cliente), "yyyy-MM-dd HH:mm:ss")

    End Sub

    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)

        v_fk_id_cliente = fk_id_cliente

    End Sub

    Public Sub setimp_ajuste_cuenta_corriente_cliente(ByVal imp_ajuste_cuenta_corriente_cliente As String)

        v_imp_ajuste_cuenta_corriente_cliente = imp_ajuste_cuenta_corriente_cliente

    End Sub

    Public Sub setes_ctacte(ByVal es_ctacte As String)

        v_es_ctacte = es_ctacte

    End Sub

    ''' <summary>
    ''' Uses an implicit join with Clientes, so an adjustment whose client row is absent is not
    ''' returned. The fields are read after closeConection, taken from the result the connection
    ''' object still holds.
    ''' </summary>
    Public Sub getAjuste_Cuenta_Corriente_Cliente(ByVal idAjuste_Cuenta_Corriente_Cliente As Long)

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "accc.id_ajuste_cuenta_corriente_cliente, "
        query &= "accc.des_ajuste_cuenta_corriente_cliente, "
        query &= "accc.fec_ajuste_cuenta_corriente_cliente, "
        query &= "accc.es_ctacte, "
        query &= "accc.fk_id_cliente, "
        query &= "c.raz_soc_cliente, "
        query &= "accc.imp_ajuste_cuenta_corriente_cliente "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes AS accc, "
        query &= "Clientes AS c "
        query &= "WHERE accc.fk_id_cliente = c.id_cliente "
        query &= "AND accc.id_ajuste_cuenta_corriente_cliente = " & idAjuste_Cuenta_Corriente_Cliente & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The id is read through obtenerNumeroNoNulo and every other column through
        ' obtenerValorNoNulo, so null columns reach the string fields as those helpers' non-null
        ' values.
        v_id_ajuste_cuenta_corriente_cliente = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_ajuste_cuenta_corriente_cliente"))
        v_des_ajuste_cuenta_corriente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_ajuste_cuenta_corriente_cliente"))
        v_fec_ajuste_cuenta_corriente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ajuste_cuenta_corriente_cliente"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_imp_ajuste_cuenta_corriente_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_ajuste_cuenta_corriente_cliente"))

    End Sub


    Public Function getes_ctacte() As String

        getes_ctacte = v_es_ctacte

    End Function

    ''' <summary>
    ''' This getter converts the text field implicitly to Long, as getfk_id_cliente does to Long and
    ''' getimp_ajuste_cuenta_corriente_cliente does to Double, so these getters expect a row loaded
    ''' by getAjuste.
    ''' </summary>
    Public Function getid_ajuste_cuenta_corriente_cliente() As Long

        getid_ajuste_cuenta_corriente_cliente = v_id_ajuste_cuenta_corriente_cliente

    End Function

    Public Function getdes_ajuste_cuenta_corriente_cliente() As String

        getdes_ajuste_cuenta_corriente_cliente = v_des_ajuste_cuenta_corriente_cliente

    End Function

    Public Function getfec_ajuste_cuenta_corriente_cliente() As String

        getfec_ajuste_cuenta_corriente_cliente = v_fec_ajuste_cuenta_corriente_cliente

    End Function

    Public Function getfk_id_cliente() As Long

        getfk_id_cliente = v_fk_id_cliente

    End Function

    Public Function getimp_ajuste_cuenta_corriente_cliente() As Double

        getimp_ajuste_cuenta_corriente_cliente = v_imp_ajuste_cuenta_corriente_cliente

    End Function

    Public Function getraz_soc_cliente() As String

        getraz_soc_cliente = v_raz_soc_cliente

    End Function

    Public Function eliminarAjuste_Cuenta_Corriente_Cliente(ByVal idAjuste_Cuenta_Corriente_Cliente As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes "
        query &= "WHERE (id_ajuste_cuenta_corriente_cliente = " & idAjuste_Cuenta_Corriente_Cliente & ") "

        eliminarAjuste_Cuenta_Corriente_Cliente = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

    End Function


    ''' <summary>
    ''' Returns True when at least one adjustment row references idCliente. Only whether the result
    ''' is empty is checked; the row contents are not used.
    ''' </summary>
    Public Function existeCliente_en_AjustesCtaCte(ByVal idCliente As Long) As Boolean

        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Ajustes_Cuenta_Corriente_Clientes "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeCliente_en_AjustesCtaCte = False
        Else
            existeCliente_en_AjustesCtaCte = True
        End If

        conPostgreSQL.closeConection()

    End Function

End Class
