' Loads one sales voucher type from Tipos_Comprobantes_Ventas into string fields that the getters
' hand back: by id, by letter with optional NC and FCE filters among active types, or by id only
' when the type is an NC or an FCE. Every loader assigns a new connection to the shared
' conPostgreSQL, runs its query and closes it; callers run one loader and then read the getters,
' which return whatever the most recent loader set. The two Sub loaders read fields without
' checking for a row, while esNC and esFCE test estaVacio and leave the fields alone when nothing
' matches.
Imports ClasesConexionGestionIntegral
Public Class clsTipo_Comprobante_Venta

    Private util As New clsUtilidades
    Private query As String


    ''' <summary>
    ''' Numeric and boolean columns are kept as text; getid_tipo_comprobante_venta converts
    ''' v_id_tipo_comprobante_venta to Long on the way out.
    ''' </summary>
    Private v_id_tipo_comprobante_venta As String
    Private v_des_tipo_comprobante_venta As String
    Private v_stock As String
    Private v_en_cuenta_corriente_suma As String
    Private v_letra As String
    Private v_es_NC As String
    Private v_es_ND As String
    Private v_es_ctacte As String
    Private v_imprime As String
    Private v_es_fce As String
    Private v_es_recibo As String

    Public Sub getTipo_Comprobante_Venta(ByVal id_tipo_comprobante_venta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcv.id_tipo_comprobante_venta, "
        query = query & "tcv.des_tipo_comprobante_venta, "
        query = query & "tcv.stock, "
        query = query & "tcv.en_cuenta_corriente_suma, "
        query = query & "tcv.es_nc, "
        query = query & "tcv.es_nd, "
        query = query & "tcv.es_ctacte, "
        query = query & "tcv.es_recibo, "
        query = query & "tcv.imprime, "
        query = query & "tcv.es_fce, "
        query = query & "tcv.letra "
        query = query & "FROM Tipos_Comprobantes_Ventas AS tcv "
        query = query & "WHERE tcv.id_tipo_comprobante_venta = " & id_tipo_comprobante_venta & " "
        conPostgreSQL.consultas(query)
        ' The connection is closed before the fields below are read through getCampo, and no
        ' estaVacio check is made, so an unknown id is not reported to the caller.
        conPostgreSQL.closeConection()

        v_id_tipo_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
        v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
        v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))

        v_es_ND = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nd"))
        v_imprime = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imprime"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_es_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fce"))
        ' Each value is fetched by column name, so the SELECT list order here need not match the
        ' other loaders.
        v_es_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_recibo"))

    End Sub

    ''' <summary>
    ''' strLetra is required; strEsNC and strEsFCE are empty for no filter or text CBool accepts,
    ''' for example strLetra "A" with strEsNC "true" adds AND tcv.es_nc = True and matches only
    ''' active A types flagged as NC.
    ''' </summary>
    Public Sub getTipo_Comprobante_Venta_x_Letra(ByVal strLetra As String, Optional ByVal strEsNC As String = "", Optional ByVal strEsFCE As String = "")
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcv.id_tipo_comprobante_venta, "
        query = query & "tcv.des_tipo_comprobante_venta, "
        query = query & "tcv.stock, "
        query = query & "tcv.en_cuenta_corriente_suma, "
        query = query & "tcv.es_nd, "
        query = query & "tcv.es_nc, "
        query = query & "tcv.imprime, "
        query = query & "tcv.es_fce, "
        query = query & "tcv.es_ctacte, "
        query = query & "tcv.es_recibo, "
        query = query & "tcv.letra "
        query = query & "FROM Tipos_Comprobantes_Ventas AS tcv "
        ' Single quotes inside strLetra are doubled, so a value such as O'B stays one string
        ' literal in the SQL.
        query = query & "WHERE tcv.letra = '" & Replace(strLetra, "'", "''") & "' "

        ' Inactive types are never returned here, unlike the by-id loader, esNC and esFCE, which
        ' ignore es_activo.
        query = query & "AND tcv.es_activo = True "
        If strEsNC <> "" Then
            query = query & "AND tcv.es_nc = " & CBool(strEsNC) & " "
        End If

        If strEsFCE <> "" Then
            query = query & "AND tcv.es_fce = " & CBool(strEsFCE) & " "
        End If

        ' Several active types can share a letter and flags; ordering by id fixes the order of the
        ' result instead of leaving it to the table.
        query = query & "ORDER BY tcv.id_tipo_comprobante_venta "
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' As in the by-id loader, fields are read after closeConection without an estaVacio check,
        ' so a missing match is not reported.
        v_id_tipo_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
        v_imprime = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imprime"))
        v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
        v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))

        v_es_ND = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nd"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_es_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fce"))
        v_es_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_recibo"))
    End Sub

    Public Function getid_tipo_comprobante_venta() As Long
        Return v_id_tipo_comprobante_venta
    End Function
    Public Function getdes_tipo_comprobante_venta() As String
        Return v_des_tipo_comprobante_venta
    End Function
    Public Function getstock() As String
        Return v_stock
    End Function
    Public Function geten_cuenta_corriente_suma() As String
        Return v_en_cuenta_corriente_suma
    End Function
    Public Function getletra() As String
        Return v_letra
    End Function
    Public Function getes_NC() As String
        Return v_es_NC
    End Function
    Public Function getes_ND() As String
        Return v_es_ND
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function
    Public Function getimprime() As String
        Return v_imprime
    End Function
    Public Function getes_fce() As String
        Return v_es_fce
    End Function
    Public Function getes_recibo() As String
        Return v_es_recibo
    End Function
    ''' <summary>
    ''' Returns True only when the id exists and its es_nc is true; on True it also loads the fields
    ''' so the getters describe that type, while False leaves them from any earlier load.
    ''' </summary>
    Public Function esNC(ByVal id_tipo_comprobante_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcv.id_tipo_comprobante_venta, "
        query = query & "tcv.des_tipo_comprobante_venta, "
        query = query & "tcv.stock, "
        query = query & "tcv.en_cuenta_corriente_suma, "
        query = query & "tcv.imprime, "
        query = query & "tcv.es_ctacte, "
        query = query & "tcv.es_fce, "
        query = query & "tcv.es_nc, "
        query = query & "tcv.es_nd, "
        query = query & "tcv.letra "
        query = query & "FROM Tipos_Comprobantes_Ventas AS tcv "
        query = query & "WHERE tcv.id_tipo_comprobante_venta = " & id_tipo_comprobante_venta & " "
        ' PostgreSQL reads the quoted 'true' as a boolean literal, matching the unquoted True used
        ' in esFCE.
        query = query & "AND tcv.es_nc = 'true' "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_tipo_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_comprobante_venta"))
            v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
            v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
            v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
            v_imprime = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imprime"))
            v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
            v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))

            v_es_ND = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nd"))
            v_es_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fce"))
            v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))

            ' es_recibo is neither selected nor assigned here, so getes_recibo still returns the
            ' value from an earlier loader, or Nothing.
            conPostgreSQL.closeConection()

            Return True
        End If
    End Function

    ''' <summary>
    ''' Same contract as esNC but tests es_fce: True loads the fields from the matching type, False
    ''' leaves them unchanged.
    ''' </summary>
    Public Function esFCE(ByVal id_tipo_comprobante_venta As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "SELECT tcv.id_tipo_comprobante_venta, "
        query = query & "tcv.des_tipo_comprobante_venta, "
        query = query & "tcv.stock, "
        query = query & "tcv.en_cuenta_corriente_suma, "
        query = query & "tcv.imprime, "
        query = query & "tcv.es_ctacte, "
        query = query & "tcv.es_fce, "
        query = query & "tcv.es_nc, "
        query = query & "tcv.es_nd, "
        query = query & "tcv.letra "
        query = query & "FROM Tipos_Comprobantes_Ventas AS tcv "
        query = query & "WHERE tcv.id_tipo_comprobante_venta = " & id_tipo_comprobante_venta & " "
        query = query & "AND tcv.es_fce = True "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio Then
            conPostgreSQL.closeConection()
            Return False
        Else
            v_id_tipo_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_tipo_comprobante_venta"))
            v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
            v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
            v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
            v_imprime = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imprime"))
            v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
            v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))

            v_es_ND = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nd"))
            v_es_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_fce"))
            v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
            ' As in esNC, v_es_recibo is not refreshed by this path.
            conPostgreSQL.closeConection()
            Return True
        End If
    End Function
    
End Class
