' Keeps in memory the one row of planes_de_cuentas_config whose id is 1, which ties each kind of
' accounting movement to an account id held as text. getPlanDeCuentaConfig fills the fields from
' that row, the set methods change them, the get methods read them back, and
' actualizarPlanDeCuentaConfig writes seventeen of them back to the same row. Both database
' methods share the query field and the connection variable conPostgreSQL, and each puts a new
' connection object into that variable before opening it. After nuevoPlanDeCuentaConfig empties
' the fields, all seventeen account fields must be set again before an update can succeed.
Imports ClasesConexionGestionIntegral

Public Class clsPlan_de_Cuenta_Config
    ''' <summary>
    ''' Used only while loading, to turn each column value read from the result into a value that
    ''' can be stored in a String field.
    ''' </summary>
    Private util As New clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' Shared SQL buffer for both database methods; each method assigns it fresh with its first
    ''' keyword before appending, so text from an earlier call never carries over.
    ''' </summary>
    Private query As String
    Private v_id_plan_de_cuenta_config As String
    ''' <summary>
    ''' Each v_fk field holds an account id as text. It is loaded from, and written to, the table
    ''' column with the same name minus the v_ prefix.
    ''' </summary>
    Private v_fk_id_plan_de_cuenta_cliente As String
    Private v_fk_id_plan_de_cuenta_debitofiscal As String
    Private v_fk_id_plan_de_cuenta_efectivo As String
    Private v_fk_id_plan_de_cuenta_cheques_terceros As String
    Private v_fk_id_plan_de_cuenta_nota_credito As String
    Private v_fk_id_plan_de_cuenta_otro As String
    Private v_fk_id_plan_de_cuenta_proveedor As String
    Private v_fk_id_plan_de_cuenta_creditofiscal As String
    Private v_fk_id_plan_de_cuenta_ret_ganancias As String
    Private v_fk_id_plan_de_cuenta_sicore_ganancias As String
    Private v_fk_id_plan_de_cuenta_ajustesctacte_proveedor As String
    Private v_fk_id_plan_de_cuenta_ajustesctacte_cliente As String
    Private v_fk_id_plan_de_cuenta_tarjeta_credito As String
    Private v_fk_id_plan_de_cuenta_ajustes_caja As String
    Private v_fk_id_plan_de_cuenta_resultado As String
    Private v_fk_id_plan_de_cuenta_facturacion_lotes As String
    Private v_fk_id_plan_de_cuenta_intereses_ganados As String

    ''' <summary>
    ''' Sets the id and all seventeen account fields to "", so every getter returns "" until a load
    ''' or setter runs. The error text and the query buffer are left untouched.
    ''' </summary>
    Public Sub nuevoPlanDeCuentaConfig()
        v_fk_id_plan_de_cuenta_intereses_ganados = ""
        v_fk_id_plan_de_cuenta_facturacion_lotes = ""
        v_id_plan_de_cuenta_config = ""
        v_fk_id_plan_de_cuenta_cliente = ""
        v_fk_id_plan_de_cuenta_debitofiscal = ""
        v_fk_id_plan_de_cuenta_efectivo = ""
        v_fk_id_plan_de_cuenta_cheques_terceros = ""
        v_fk_id_plan_de_cuenta_nota_credito = ""
        v_fk_id_plan_de_cuenta_otro = ""
        v_fk_id_plan_de_cuenta_ajustesctacte_cliente = ""
        v_fk_id_plan_de_cuenta_proveedor = ""
        v_fk_id_plan_de_cuenta_creditofiscal = ""
        v_fk_id_plan_de_cuenta_ret_ganancias = ""
        v_fk_id_plan_de_cuenta_sicore_ganancias = ""
        v_fk_id_plan_de_cuenta_ajustesctacte_proveedor = ""
        v_fk_id_plan_de_cuenta_resultado = ""
        v_fk_id_plan_de_cuenta_tarjeta_credito = ""
        v_fk_id_plan_de_cuenta_ajustes_caja = ""
    End Sub

    ''' <summary>
    ''' Returns whatever error text is stored; limpiarMensajedeError sets it back to "".
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' The setters store the text exactly as given, with no checking. A value that is not a whole
    ''' number is accepted here and fails only later, when actualizarPlanDeCuentaConfig passes it
    ''' through CLng.
    ''' </summary>
    Public Sub setfk_id_plan_de_cuenta_intereses_ganados(ByVal fk_id_plan_de_cuenta_intereses_ganados As String)
        v_fk_id_plan_de_cuenta_intereses_ganados = fk_id_plan_de_cuenta_intereses_ganados
    End Sub

    Public Sub setfk_id_plan_de_cuenta_facturacion_lotes(ByVal fk_id_plan_de_cuenta_facturacion_lotes As String)
        v_fk_id_plan_de_cuenta_facturacion_lotes = fk_id_plan_de_cuenta_facturacion_lotes
    End Sub

    Public Sub setfk_id_plan_de_cuenta_ajustesctacte_proveedor(ByVal fk_id_plan_de_cuenta_ajustesctacte_proveedor As String)
        v_fk_id_plan_de_cuenta_ajustesctacte_proveedor = fk_id_plan_de_cuenta_ajustesctacte_proveedor
    End Sub

    Public Sub setfk_id_plan_de_cuenta_proveedor(ByVal fk_id_plan_de_cuenta_proveedor As String)
        v_fk_id_plan_de_cuenta_proveedor = fk_id_plan_de_cuenta_proveedor
    End Sub

    Public Sub setfk_id_plan_de_cuenta_creditofiscal(ByVal fk_id_plan_de_cuenta_creditofiscal As String)
        v_fk_id_plan_de_cuenta_creditofiscal = fk_id_plan_de_cuenta_creditofiscal
    End Sub

    Public Sub setfk_id_plan_de_cuenta_ajustesctacte_cliente(ByVal fk_id_plan_de_cuenta_ajustesctacte_cliente As String)
        v_fk_id_plan_de_cuenta_ajustesctacte_cliente = fk_id_plan_de_cuenta_ajustesctacte_cliente
    End Sub

    Public Sub setfk_id_plan_de_cuenta_debitofiscal(ByVal fk_id_plan_de_cuenta_debitofiscal As String)
        v_fk_id_plan_de_cuenta_debitofiscal = fk_id_plan_de_cuenta_debitofiscal
    End Sub

    Public Sub setfk_id_plan_de_cuenta_cliente(ByVal fk_id_plan_de_cuenta_cliente As String)
        v_fk_id_plan_de_cuenta_cliente = fk_id_plan_de_cuenta_cliente
    End Sub

    Public Sub setfk_id_plan_de_cuenta_resultado(ByVal fk_id_plan_de_cuenta_resultado As String)
        v_fk_id_plan_de_cuenta_resultado = fk_id_plan_de_cuenta_resultado
    End Sub

    Public Sub setfk_id_plan_de_cuenta_cheques_terceros(ByVal fk_id_plan_de_cuenta_cheques_terceros As String)
        v_fk_id_plan_de_cuenta_cheques_terceros = fk_id_plan_de_cuenta_cheques_terceros
    End Sub

    Public Sub setfk_id_plan_de_cuenta_efectivo(ByVal fk_id_plan_de_cuenta_efectivo As String)
        v_fk_id_plan_de_cuenta_efectivo = fk_id_plan_de_cuenta_efectivo
    End Sub

    Public Sub setfk_id_plan_de_cuenta_nota_credito(ByVal fk_id_plan_de_cuenta_nota_credito As String)
        v_fk_id_plan_de_cuenta_nota_credito = fk_id_plan_de_cuenta_nota_credito
    End Sub

    Public Sub setfk_id_plan_de_cuenta_otro(ByVal fk_id_plan_de_cuenta_otro As String)
        v_fk_id_plan_de_cuenta_otro = fk_id_plan_de_cuenta_otro
    End Sub

    Public Sub setfk_id_plan_de_cuenta_ret_ganancias(ByVal fk_id_plan_de_cuenta_ret_ganancias As String)
        v_fk_id_plan_de_cuenta_ret_ganancias = fk_id_plan_de_cuenta_ret_ganancias
    End Sub

    Public Sub setfk_id_plan_de_cuenta_sicore_ganancias(ByVal fk_id_plan_de_cuenta_sicore_ganancias As String)
        v_fk_id_plan_de_cuenta_sicore_ganancias = fk_id_plan_de_cuenta_sicore_ganancias
    End Sub

    Public Sub setfk_id_plan_de_cuenta_tarjeta_credito(ByVal fk_id_plan_de_cuenta_tarjeta_credito As String)
        v_fk_id_plan_de_cuenta_tarjeta_credito = fk_id_plan_de_cuenta_tarjeta_credito
    End Sub

    Public Sub setfk_id_plan_de_cuenta_ajustes_caja(ByVal fk_id_plan_de_cuenta_ajustes_caja As String)
        v_fk_id_plan_de_cuenta_ajustes_caja = fk_id_plan_de_cuenta_ajustes_caja
    End Sub

    ''' <summary>
    ''' Writes the seventeen account fields to row 1 in a single UPDATE statement. If no row has id
    ''' 1, the statement matches nothing and no data changes. Any exception, whether from building
    ''' the SQL or from running it, still reaches the caller after the Finally block has run.
    ''' </summary>
    Public Sub actualizarPlanDeCuentaConfig()
        ' Replaces the shared connection object with a new one each call, so no state from an
        ' earlier query or update is reused.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "UPDATE planes_de_cuentas_config "
        ' Every field must hold text that converts to a whole number in Long range before this
        ' runs. CLng("") throws, so right after nuevoPlanDeCuentaConfig each of the seventeen
        ' account fields has to be set first, or the method stops here and the connection
        ' opened above is closed without saving. Passing each value through CLng and back means only the
        ' converted number goes into the SQL, so "0042" is written as 42.
        query = query & "SET fk_id_plan_de_cuenta_cliente = " & CStr(CLng(v_fk_id_plan_de_cuenta_cliente)) & ", "
        ' Worked example: with the debit field holding "15", this line appends
        ' "fk_id_plan_de_cuenta_debitofiscal = 15, " to the statement.
        query = query & "fk_id_plan_de_cuenta_debitofiscal = " & CStr(CLng(v_fk_id_plan_de_cuenta_debitofiscal)) & ", "
        'Cuenta 3.103.1 - 1.017.13  Facturacion de lotes (ObraMano) - No aparece en proformas a articulos
        query = query & "fk_id_plan_de_cuenta_facturacion_lotes = " & CStr(CLng(v_fk_id_plan_de_cuenta_facturacion_lotes)) & ", "
        'Cuenta 3.102.2 - 4.104.1       Intereses Ganados - No aparece en proformas a articulos
        query = query & "fk_id_plan_de_cuenta_intereses_ganados = " & CStr(CLng(v_fk_id_plan_de_cuenta_intereses_ganados)) & ", "
        ' The order of the SET pairs does not matter to the database. Only the separators matter:
        ' every pair ends in ", " except the last one.
        query = query & "fk_id_plan_de_cuenta_otro = " & CStr(CLng(v_fk_id_plan_de_cuenta_otro)) & ", "
        'cuenta por pagar con signo contrario
        query = query & "fk_id_plan_de_cuenta_nota_credito = " & CStr(CLng(v_fk_id_plan_de_cuenta_nota_credito)) & ", "
        'mismo signo
        query = query & "fk_id_plan_de_cuenta_efectivo = " & CStr(CLng(v_fk_id_plan_de_cuenta_efectivo)) & ", "
        query = query & "fk_id_plan_de_cuenta_cheques_terceros = " & CStr(CLng(v_fk_id_plan_de_cuenta_cheques_terceros)) & ", "
        query = query & "fk_id_plan_de_cuenta_proveedor = " & CStr(CLng(v_fk_id_plan_de_cuenta_proveedor)) & ", "
        query = query & "fk_id_plan_de_cuenta_ret_ganancias = " & CStr(CLng(v_fk_id_plan_de_cuenta_ret_ganancias)) & ", "
        query = query & "fk_id_plan_de_cuenta_sicore_ganancias = " & CStr(CLng(v_fk_id_plan_de_cuenta_sicore_ganancias)) & ", "
        query = query & "fk_id_plan_de_cuenta_ajustes_caja = " & CStr(CLng(v_fk_id_plan_de_cuenta_ajustes_caja)) & ", "
        query = query & "fk_id_plan_de_cuenta_tarjeta_credito = " & CStr(CLng(v_fk_id_plan_de_cuenta_tarjeta_credito)) & ", "
        query = query & "fk_id_plan_de_cuenta_ajustesctacte_cliente = " & CStr(CLng(v_fk_id_plan_de_cuenta_ajustesctacte_cliente)) & ", "
        query = query & "fk_id_plan_de_cuenta_ajustesctacte_proveedor = " & CStr(CLng(v_fk_id_plan_de_cuenta_ajustesctacte_proveedor)) & ", "
        query = query & "fk_id_plan_de_cuenta_creditofiscal = " & CStr(CLng(v_fk_id_plan_de_cuenta_creditofiscal)) & ", "
        ' This last assignment ends in a space instead of a comma, so that WHERE follows as valid
        ' SQL. If a new column is appended after it, this line needs a comma and the new line
        ' takes the trailing space.
        query = query & "fk_id_plan_de_cuenta_resultado = " & CStr(CLng(v_fk_id_plan_de_cuenta_resultado)) & " "

        ' Only the config row with id 1 is updated. The load below reads the same fixed id, so
        ' load and save always refer to one row.
        query = query & "WHERE (id_plan_de_cuenta_config = 1)"

        ' Runs the assembled UPDATE. Any error raised here passes through the Finally below before
        ' reaching the caller.
        conPostgreSQL.actualizacion(query)

        Finally
        ' Runs even when CLng or actualizacion throws, so a failed update does not leave the
        ' shared connection open.
        conPostgreSQL.closeConection()
        End Try

    End Sub

    ''' <summary>
    ''' The getters return the text last loaded by getPlanDeCuentaConfig or last given to a setter,
    ''' or "" after nuevoPlanDeCuentaConfig. The value is not converted, so callers that need a
    ''' number must convert it themselves.
    ''' </summary>
    Public Function getfk_id_plan_de_cuenta_creditofiscal() As String
        Return v_fk_id_plan_de_cuenta_creditofiscal
    End Function

    Public Function getfk_id_plan_de_cuenta_proveedor() As String
        Return v_fk_id_plan_de_cuenta_proveedor
    End Function

    Public Function getfk_id_plan_de_cuenta_cliente() As String
        Return v_fk_id_plan_de_cuenta_cliente
    End Function

    Public Function getfk_id_plan_de_cuenta_debitofiscal() As String
        Return v_fk_id_plan_de_cuenta_debitofiscal
    End Function

    Public Function getfk_id_plan_de_cuenta_facturacion_lotes() As String
        Return v_fk_id_plan_de_cuenta_facturacion_lotes
    End Function

    Public Function getfk_id_plan_de_cuenta_ajustes_caja() As String
        Return v_fk_id_plan_de_cuenta_ajustes_caja
    End Function

    Public Function getfk_id_plan_de_cuenta_resultado() As String
        Return v_fk_id_plan_de_cuenta_resultado
    End Function

    Public Function getfk_id_plan_de_cuenta_intereses_ganados() As String
        Return v_fk_id_plan_de_cuenta_intereses_ganados
    End Function

    Public Function getfk_id_plan_de_cuenta_otro() As String
        Return v_fk_id_plan_de_cuenta_otro
    End Function

    Public Function getfk_id_plan_de_cuenta_nota_credito() As String
        Return v_fk_id_plan_de_cuenta_nota_credito
    End Function

    Public Function getfk_id_plan_de_cuenta_efectivo() As String
        Return v_fk_id_plan_de_cuenta_efectivo
    End Function

    Public Function getfk_id_plan_de_cuenta_cheques_terceros() As String
        Return v_fk_id_plan_de_cuenta_cheques_terceros
    End Function

    Public Function getfk_id_plan_de_cuenta_ajustesctacte_cliente() As String
        Return v_fk_id_plan_de_cuenta_ajustesctacte_cliente
    End Function

    Public Function getfk_id_plan_de_cuenta_ajustesctacte_proveedor() As String
        Return v_fk_id_plan_de_cuenta_ajustesctacte_proveedor
    End Function

    Public Function getfk_id_plan_de_cuenta_ret_ganancias() As String
        Return v_fk_id_plan_de_cuenta_ret_ganancias
    End Function

    Public Function getfk_id_plan_de_cuenta_sicore_ganancias() As String
        Return v_fk_id_plan_de_cuenta_sicore_ganancias
    End Function

    Public Function getfk_id_plan_de_cuenta_tarjeta_credito() As String
        Return v_fk_id_plan_de_cuenta_tarjeta_credito
    End Function

    ''' <summary>
    ''' Loads row 1 into the fields. If consultas throws, none of the assignments below run and
    ''' every field keeps its previous value.
    ''' </summary>
    Public Sub getPlanDeCuentaConfig()
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' The column list is built one piece at a time. Every item except the last ends in ", ",
        ' and the last is followed by FROM.
        query = "SELECT "
        query = query & "pcc.fk_id_plan_de_cuenta_cliente, "
        query = query & "pcc.fk_id_plan_de_cuenta_debitofiscal, "
        query = query & "pcc.fk_id_plan_de_cuenta_otro, "
        query = query & "pcc.fk_id_plan_de_cuenta_nota_credito, "
        query = query & "pcc.fk_id_plan_de_cuenta_efectivo, "
        query = query & "pcc.fk_id_plan_de_cuenta_cheques_terceros, "
        query = query & "pcc.fk_id_plan_de_cuenta_tarjeta_credito, "
        query = query & "pcc.fk_id_plan_de_cuenta_ajustesctacte_cliente, "
        query = query & "pcc.fk_id_plan_de_cuenta_ajustes_caja, "
        query = query & "pcc.fk_id_plan_de_cuenta_creditofiscal, "
        query = query & "pcc.fk_id_plan_de_cuenta_proveedor, "
        'Cuenta 3.103.1 - 1.017.13  Facturacion de lotes (ObraMano)
        query = query & "pcc.fk_id_plan_de_cuenta_facturacion_lotes, "
        'Cuenta 3.102.2 - 4.104.1       Intereses Ganados
        query = query & "pcc.fk_id_plan_de_cuenta_intereses_ganados, "
        query = query & "pcc.fk_id_plan_de_cuenta_otro, "


        query = query & "pcc.fk_id_plan_de_cuenta_ret_ganancias, "
        query = query & "pcc.fk_id_plan_de_cuenta_sicore_ganancias, "
        query = query & "pcc.fk_id_plan_de_cuenta_ajustesctacte_proveedor, "
        query = query & "pcc.fk_id_plan_de_cuenta_resultado "
        query = query & "FROM planes_de_cuentas_config AS pcc "
        ' Uses the same fixed id as the update, so reading and writing always address one config
        ' row.
        query = query & "WHERE pcc.id_plan_de_cuenta_config = 1 "

        ' Runs the SELECT. Each getCampo call below then reads one column of the result by its
        ' name.
        conPostgreSQL.consultas(query)

        ' The connection is closed before any column is read, so the getCampo calls below take
        ' their data from what consultas kept in the connection object, not from an open link.
        conPostgreSQL.closeConection()

        ' Each column is passed through obtenerValorNoNulo before it is stored, so a NULL in the
        ' table is not placed directly into a String field.
        v_fk_id_plan_de_cuenta_creditofiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_creditofiscal"))
        v_fk_id_plan_de_cuenta_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_proveedor"))
        v_fk_id_plan_de_cuenta_debitofiscal = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_debitofiscal"))
        v_fk_id_plan_de_cuenta_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_cliente"))
        v_fk_id_plan_de_cuenta_resultado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_resultado"))
        v_fk_id_plan_de_cuenta_otro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_otro"))
        v_fk_id_plan_de_cuenta_nota_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_nota_credito"))
        v_fk_id_plan_de_cuenta_efectivo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_efectivo"))
        v_fk_id_plan_de_cuenta_cheques_terceros = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_cheques_terceros"))
        v_fk_id_plan_de_cuenta_ajustesctacte_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_ajustesctacte_cliente"))
        v_fk_id_plan_de_cuenta_ajustesctacte_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_ajustesctacte_proveedor"))
        v_fk_id_plan_de_cuenta_otro = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_otro"))
        v_fk_id_plan_de_cuenta_ret_ganancias = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_ret_ganancias"))
        v_fk_id_plan_de_cuenta_sicore_ganancias = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_sicore_ganancias"))
        v_fk_id_plan_de_cuenta_tarjeta_credito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_tarjeta_credito"))
        v_fk_id_plan_de_cuenta_ajustes_caja = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_ajustes_caja"))
        ' Overwrites the value just stored, so ajustes_caja ends up holding whatever
        ' obtenerNumeroNoNulo returns for that column. This is the same helper used for
        ' intereses_ganados on the next line.
        v_fk_id_plan_de_cuenta_ajustes_caja = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_ajustes_caja"))
        v_fk_id_plan_de_cuenta_intereses_ganados = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_intereses_ganados"))
        ' facturacion_lotes goes back to obtenerValorNoNulo, like most of the other columns, and
        ' is the last field filled by the load.
        v_fk_id_plan_de_cuenta_facturacion_lotes = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta_facturacion_lotes"))
    End Sub
End Class
