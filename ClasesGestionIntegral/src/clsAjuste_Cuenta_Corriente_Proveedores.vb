' Holds one row of Ajustes_Cuenta_Corriente_Proveedores as string fields and moves it to and from
' PostgreSQL. Callers fill the fields through the set methods, or load them with
' getAjuste_Cuenta_Corriente_Proveedor, and then call the insert or update method, which builds
' SQL text from those strings. The typed get methods convert the strings back to Long or Double
' when called. Every database method assigns a new clsConectarPostgreSQL to conPostgreSQL, opens
' it, runs one statement and closes it; the other classes also reassign that variable.
Imports ClasesConexionGestionIntegral
Public Class clsAjuste_Cuenta_Corriente_Proveedores
    Private util As New clsUtilidades
    Private MensajedeError As String
    Private query As String
    Private v_id_ajuste_cuenta_corriente_proveedor As String
    Private v_des_ajuste_cuenta_corriente_proveedor As String
    Private v_fec_ajuste_cuenta_corriente_proveedor As String
    Private v_imp_ajuste_cuenta_corriente_proveedor As String
    Private v_fk_id_proveedor As String
    Private v_raz_soc_proveedor As String
    Private v_es_ctacte As String

    ''' <summary>
    ''' Empties the fields before a new row is filled in, but v_raz_soc_proveedor keeps the last
    ''' loaded value. Saving straight after this, without the setters, throws, because CLng, CBool
    ''' and CDbl reject an empty string.
    ''' </summary>
    Public Sub nuevoAjuste_Cuenta_Corriente_Proveedor()
        v_id_ajuste_cuenta_corriente_proveedor = ""
        v_des_ajuste_cuenta_corriente_proveedor = ""
        v_fec_ajuste_cuenta_corriente_proveedor = ""
        v_imp_ajuste_cuenta_corriente_proveedor = ""
        v_fk_id_proveedor = ""
        v_es_ctacte = ""
    End Sub

    ''' <summary>
    ''' Inserts the fields as a new row and returns what insercion reports. The id column is not in
    ''' the column list, so no id is sent.
    ''' </summary>
    Public Function guardarAjuste_Cuenta_Corriente_Proveedor() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Finally closes the connection even when a conversion below throws, such as a non-numeric
        ' fk_id_proveedor, and the exception still reaches the caller. openConection runs before
        ' the Try.
        Try
        query = "INSERT INTO Ajustes_Cuenta_Corriente_Proveedores "
        query = query & "(des_ajuste_cuenta_corriente_proveedor, "
        query = query & "fec_ajuste_cuenta_corriente_proveedor, "
        query = query & "fk_id_proveedor, "
        query = query & "es_ctacte, "
        query = query & "imp_ajuste_cuenta_corriente_proveedor) "
        ' Single quotes are doubled so the text stays one SQL literal, e.g. it's becomes 'it''s'.
        query = query & "VALUES ('" & Replace(v_des_ajuste_cuenta_corriente_proveedor, "'", "''") & "', "
        query = query & "'" & v_fec_ajuste_cuenta_corriente_proveedor & "', "
        query = query & CLng(v_fk_id_proveedor) & ", "
        query = query & CBool(v_es_ctacte) & ", "
        ' CDbl parses with the current culture, but the invariant ToString always writes a dot.
        ' Under a comma culture, 1234,5 reaches the SQL as 1234.5.
        query = query & CDbl(v_imp_ajuste_cuenta_corriente_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & ") "

        guardarAjuste_Cuenta_Corriente_Proveedor = conPostgreSQL.insercion(query)
        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Rewrites des_, fec_, es_ctacte and imp_ of the row with idAjuste and returns what
    ''' actualizacion reports. fk_id_proveedor is not in the SET list, so this cannot move a row to
    ''' another supplier.
    ''' </summary>
    Public Function actualizarAjuste_Cuenta_Corriente_Proveedor(ByVal idAjuste As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        Try
        query = "UPDATE Ajustes_Cuenta_Corriente_Proveedores "
        query = query & "SET des_ajuste_cuenta_corriente_proveedor = '" & Replace(v_des_ajuste_cuenta_corriente_proveedor, "'", "''") & "', "
        query = query & "fec_ajuste_cuenta_corriente_proveedor = '" & v_fec_ajuste_cuenta_corriente_proveedor & "', "
        query = query & "es_ctacte = " & CBool(v_es_ctacte) & ", "
        query = query & "imp_ajuste_cuenta_corriente_proveedor = " & CDbl(v_imp_ajuste_cuenta_corriente_proveedor).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        query = query & "WHERE (id_ajuste_cuenta_corriente_proveedor = " & idAjuste & ")"

        actualizarAjuste_Cuenta_Corriente_Proveedor = conPostgreSQL.actualizacion(query)

        Finally
        conPostgreSQL.closeConection()
        End Try
    End Function

    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    Public Sub setes_ctacte(ByVal es_ctacte As String)
        v_es_ctacte = es_ctacte
    End Sub

    Public Sub setdes_ajuste_cuenta_corriente_proveedor(ByVal des_ajuste_cuenta_corriente_proveedor As String)
        v_des_ajuste_cuenta_corriente_proveedor = des_ajuste_cuenta_corriente_proveedor
    End Sub

    Public Sub setfec_ajuste_cuenta_corriente_proveedor(ByVal fec_ajuste_cuenta_corriente_proveedor As String)
        ' CDate parses the input and Format stores it as yyyy-MM-dd HH:mm:ss, so an unparseable
        ' string throws here rather than at save time.
        v_fec_ajuste_cuenta_corriente_proveedor = Format(CDate(fec_ajuste_cuenta_corriente_proveedor), "yyyy-MM-dd HH:mm:ss")
    End Sub

    Public Sub setfk_id_proveedor(ByVal fk_id_proveedor As String)
        v_fk_id_proveedor = fk_id_proveedor
    End Sub

    Public Sub setimp_ajuste_cuenta_corriente_proveedor(ByVal imp_ajuste_cuenta_corriente_proveedor As String)
        v_imp_ajuste_cuenta_corriente_proveedor = imp_ajuste_cuenta_corriente_proveedor
    End Sub

    ''' <summary>
    ''' Loads the row with this id and joins Proveedores to fill v_raz_soc_proveedor. The join
    ''' requires a matching supplier row. Fields are read through getCampo after closeConection,
    ''' from the result consultas left in conPostgreSQL.
    ''' </summary>
    Public Sub getAjuste_Cuenta_Corriente_Proveedor(ByVal idAjuste_Cuenta_Corriente_Proveedor As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query = query & "accp.id_ajuste_cuenta_corriente_proveedor, "
        query = query & "accp.des_ajuste_cuenta_corriente_proveedor, "
        query = query & "accp.fec_ajuste_cuenta_corriente_proveedor, "
        query = query & "accp.es_ctacte, "
        query = query & "accp.fk_id_proveedor, "
        query = query & "p.raz_soc_proveedor, "
        query = query & "accp.imp_ajuste_cuenta_corriente_proveedor "
        query = query & "FROM Ajustes_Cuenta_Corriente_Proveedores AS accp, "
        query = query & "Proveedores AS p "
        query = query & "WHERE accp.fk_id_proveedor = p.id_proveedor "
        query = query & "AND accp.id_ajuste_cuenta_corriente_proveedor = " & idAjuste_Cuenta_Corriente_Proveedor & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Only the id goes through obtenerNumeroNoNulo; every other column, including the numeric
        ' ones, goes through obtenerValorNoNulo before CStr.
        v_id_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_ajuste_cuenta_corriente_proveedor")))
        v_des_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_ajuste_cuenta_corriente_proveedor")))
        v_fec_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ajuste_cuenta_corriente_proveedor")))
        v_fk_id_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor")))
        v_raz_soc_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor")))
        v_es_ctacte = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte")))
        v_imp_ajuste_cuenta_corriente_proveedor = CStr(util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_ajuste_cuenta_corriente_proveedor")))
    End Sub

    ''' <summary>
    ''' Returns True when at least one row references idProveedor, and False when the query returns
    ''' none.
    ''' </summary>
    Public Function existeProveedor_en_AjustesCtaCte(ByVal idProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Ajustes_Cuenta_Corriente_Proveedores "
        query = query & "WHERE (fk_id_proveedor = " & idProveedor & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            existeProveedor_en_AjustesCtaCte = False
        Else
            existeProveedor_en_AjustesCtaCte = True
        End If

        conPostgreSQL.closeConection()
    End Function
    Public Function getes_ctacte() As String
        getes_ctacte = v_es_ctacte
    End Function

    ''' <summary>
    ''' CLng of the stored string, which throws when the field is empty, as it is after
    ''' nuevoAjuste_Cuenta_Corriente_Proveedor.
    ''' </summary>
    Public Function getid_ajuste_cuenta_corriente_proveedor() As Long
        getid_ajuste_cuenta_corriente_proveedor = CLng(v_id_ajuste_cuenta_corriente_proveedor)
    End Function

    Public Function getdes_ajuste_cuenta_corriente_proveedor() As String
        getdes_ajuste_cuenta_corriente_proveedor = v_des_ajuste_cuenta_corriente_proveedor
    End Function

    Public Function getraz_soc_proveedor() As String
        getraz_soc_proveedor = v_raz_soc_proveedor
    End Function

    Public Function getfec_ajuste_cuenta_corriente_proveedor() As String
        getfec_ajuste_cuenta_corriente_proveedor = v_fec_ajuste_cuenta_corriente_proveedor
    End Function

    Public Function getfk_id_proveedor() As Long
        getfk_id_proveedor = CLng(v_fk_id_proveedor)
    End Function

    Public Function getimp_ajuste_cuenta_corriente_proveedor() As Double
        getimp_ajuste_cuenta_corriente_proveedor = CDbl(v_imp_ajuste_cuenta_corriente_proveedor)
    End Function

    ''' <summary>
    ''' Deletes by id and returns what eliminacion reports.
    ''' </summary>
    Public Function eliminarAjuste_Cuenta_Corriente_Proveedor(ByVal idAjuste_Cuenta_Corriente_Proveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Ajustes_Cuenta_Corriente_Proveedores "
        query = query & "WHERE (id_ajuste_cuenta_corriente_proveedor = " & idAjuste_Cuenta_Corriente_Proveedor & ") "

        eliminarAjuste_Cuenta_Corriente_Proveedor = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
End Class
