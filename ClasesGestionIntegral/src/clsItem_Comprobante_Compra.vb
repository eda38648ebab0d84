''' <summary>
''' Holds one purchase-voucher line item as text fields and moves it to and from the
''' Items_Comprobantes_Compras table in PostgreSQL. The setters fill the text fields, and
''' guardarItem_Comprobante_Compra converts them to numbers and writes them as one INSERT.
''' getItem_Comprobante_Compra fills the same fields, plus joined descriptions, from a single row,
''' and the typed getters convert them back with CDbl or CLng. Every database method replaces the
''' shared conPostgreSQL object with a new connection, opens it, runs its statement and closes it,
''' so calls never reuse each other's connections. The remaining queries check whether any item
''' references a given imputation account or non-taxed type, or delete all items of one voucher.
''' </summary>
Public Class clsItem_Comprobante_Compra

    ''' <summary>
    ''' Helper used when loading a row to coerce possibly null column values before they are stored
    ''' in the text fields.
    ''' </summary>
    Private util As New clsUtilidades()

    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text of the most recent statement; each database method starts it over with a
    ''' plain assignment before appending.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Quantities, amounts, percentages and keys are kept as strings exactly as set or loaded. They
    ''' are only parsed when saving or when a typed getter is called, so an unparsable value shows
    ''' up at that point as an InvalidCastException.
    ''' </summary>
    Private v_id_item_comprobante_compra As String
    Private v_can_item_comprobante_compra As String
    Private v_imp_neto_item_comprobante_compra As String
    Private v_porc_iva_item_comprobante_compra As String
    Private v_imp_int_item_comprobante_compra As String
    Private v_porc_desc_item_comprobante_compra As String
    Private v_fk_id_comprobante_compra As String
    Private v_fk_id_cuenta_imputacion_item_compra As String
    Private v_des_cuenta_imputacion_item_compra As String
    Private v_fk_id_tipo_no_gravado_compra As String
    Private v_des_tipo_no_gravado_compra As String
    Private v_fk_id_plan_de_cuenta As String
    Private v_des_plan_de_cuenta As String
    Private v_cod_plan_de_cuenta As String

    ''' <summary>
    ''' Amounts returned by the getimporte getters; as Double fields they start at 0.
    ''' </summary>
    Private v_importeNeto As Double
    Private v_importeIVA As Double
    Private v_importeDescuentoRecargo As Double
    Private v_importeImpuestosInternos As Double
    Private v_importeTotal As Double

    ''' <summary>
    ''' Clears the keys, quantity, amounts and percentages to empty strings so a new item can be
    ''' filled through the setters. The descriptions and plan code are not cleared and keep any
    ''' values from an earlier load. After this call, every numeric field except the non-taxed type
    ''' must be set again before saving, because CDbl and CLng throw on an empty string.
    ''' </summary>
    Public Sub nuevoItem_Comprobante_Compra()

        v_id_item_comprobante_compra = ""
        v_can_item_comprobante_compra = ""
        v_imp_neto_item_comprobante_compra = ""
        v_imp_int_item_comprobante_compra = ""
        v_fk_id_comprobante_compra = ""
        v_fk_id_plan_de_cuenta = ""
        v_fk_id_cuenta_imputacion_item_compra = ""
        v_porc_iva_item_comprobante_compra = ""
        v_porc_desc_item_comprobante_compra = ""
        v_fk_id_tipo_no_gravado_compra = ""

    End Sub

    Public Function guardarItem_Comprobante_Compra() As Boolean

        ' Starts a fresh connection for this insert; it is closed again once the statement has
        ' run.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "INSERT INTO Items_Comprobantes_Compras "
        query &= "(can_item_comprobante_compra, "
        query &= "porc_iva_item_comprobante_compra, "
        query &= "imp_neto_item_comprobante_compra, "
        query &= "imp_int_item_comprobante_compra, "
        query &= "porc_desc_item_comprobante_compra, "
        query &= "fk_id_comprobante_compra, "
        query &= "fk_id_tipo_no_gravado_compra, "
        query &= "fk_id_plan_de_cuenta, "
        query &= "fk_id_cuenta_imputacion_item_compra) "

        ' CDbl parses each numeric text with the current culture, and ToString writes it back with
        ' the invariant culture, so the SQL gets a dot as decimal separator. For example, under a
        ' culture with a decimal comma, a net amount set as "100,50" becomes 100.5 in the
        ' statement.
        query &= "VALUES (" & CDbl(v_can_item_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_porc_iva_item_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_neto_item_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_int_item_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_porc_desc_item_comprobante_compra).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' Keys are parsed with CLng and appended as plain integer digits, so they need no quoting
        ' in the SQL.
        query &= CLng(v_fk_id_comprobante_compra) & ", "

        ' A blank or whitespace-only non-taxed type is written as SQL Null, the only column this
        ' method can leave Null. Trim needs the field to hold a string, so
        ' nuevoItem_Comprobante_Compra or the setter must have run first. With voucher "15", type
        ' "", plan "7" and account "3", the statement ends with 15, Null, 7, 3).
        If (v_fk_id_tipo_no_gravado_compra.Trim() = "") Then
            query &= "Null, "
        Else
            query &= CLng(v_fk_id_tipo_no_gravado_compra) & ", "
        End If

        query &= CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= CLng(v_fk_id_cuenta_imputacion_item_compra) & ") "

        ' The method returns whatever insercion reports for the statement, and the connection is
        ' closed only after that result is taken.
        guardarItem_Comprobante_Compra = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returns the stored error text; limpiarMensajedeError resets it to an empty string.
    ''' </summary>
    Public Function getMensajedeError() As String
        getMensajedeError = MensajedeError
    End Function

    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Setters store the caller's text unchanged; no format check happens until the value is parsed
    ''' in guardarItem_Comprobante_Compra or a typed getter.
    ''' </summary>
    Public Sub setimp_neto_item_comprobante_compra(ByVal imp_neto_item_comprobante_compra As String)
        v_imp_neto_item_comprobante_compra = imp_neto_item_comprobante_compra
    End Sub

    Public Sub setimp_int_item_comprobante_compra(ByVal imp_int_item_comprobante_compra As String)
        v_imp_int_item_comprobante_compra = imp_int_item_comprobante_compra
    End Sub

    Public Sub setporc_desc_item_comprobante_compra(ByVal porc_desc_item_comprobante_compra As String)
        v_porc_desc_item_comprobante_compra = porc_desc_item_comprobante_compra
    End Sub

    Public Sub setcan_item_comprobante_compra(ByVal can_item_comprobante_compra As String)
        v_can_item_comprobante_compra = can_item_comprobante_compra
    End Sub

    Public Sub setfk_id_comprobante_compra(ByVal fk_id_comprobante_compra As String)
        v_fk_id_comprobante_compra = fk_id_comprobante_compra
    End Sub

    Public Sub setfk_id_cuenta_imputacion_item_compra(ByVal fk_id_cuenta_imputacion_item_compra As String)
        v_fk_id_cuenta_imputacion_item_compra = fk_id_cuenta_imputacion_item_compra
    End Sub

    Public Sub setporc_iva_item_comprobante_compra(ByVal porc_iva_item_comprobante_compra As String)
        v_porc_iva_item_comprobante_compra = porc_iva_item_comprobante_compra
    End Sub

    Public Sub setfk_id_tipo_no_gravado_compra(ByVal fk_id_tipo_no_gravado_compra As String)
        v_fk_id_tipo_no_gravado_compra = fk_id_tipo_no_gravado_compra
    End Sub

    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    ''' <summary>
    ''' Loads one line item by its id into this object, replacing the current values. The account
    ''' and plan keys must match a row in their joined tables for the item to be returned; an item
    ''' with no non-taxed type is loaded with that type and its description left blank.
    ''' </summary>
    Public Sub getItem_Comprobante_Compra(ByVal id_item_comprobante_compra As Long)

        ' Opens a new connection for this lookup. The statement runs and the connection is closed
        ' before any field is read, so the values below come from the results that conPostgreSQL
        ' holds after consultas.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT icc.id_item_comprobante_compra, "
        query &= "icc.can_item_comprobante_compra, "
        query &= "icc.porc_iva_item_comprobante_compra, "
        query &= "icc.imp_neto_item_comprobante_compra, "
        query &= "icc.imp_int_item_comprobante_compra, "
        query &= "icc.porc_desc_item_comprobante_compra, "
        query &= "icc.fk_id_comprobante_compra, "
        query &= "icc.fk_id_plan_de_cuenta, "
        query &= "icc.fk_id_tipo_no_gravado_compra, "
        query &= "tngc.des_tipo_no_gravado_compra, "
        query &= "icc.fk_id_cuenta_imputacion_item_compra, "
        query &= "ciic.des_cuenta_imputacion_item_compra, "
        query &= "pc.des_plan_de_cuenta, "
        query &= "pc.cod_plan_de_cuenta "
        query &= "FROM Items_Comprobantes_Compras AS icc "
        ' The LEFT JOIN binds only the item and non-taxed type tables, so its ON clause can
        ' reference just those two; the plan and imputation-account tables are joined through the
        ' WHERE conditions instead.
        query &= "LEFT JOIN Tipos_No_Gravados_Compras AS tngc "
        query &= "ON icc.fk_id_tipo_no_gravado_compra = tngc.id_tipo_no_gravado_compra, "
        query &= "planes_de_cuentas AS pc, "
        query &= "Cuentas_Imputacion_Items_Compras AS ciic "
        query &= "WHERE icc.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query &= "AND icc.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        ' The id is a Long appended as plain digits, so only items with exactly that id match.
        query &= "AND icc.id_item_comprobante_compra = " & id_item_comprobante_compra & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' Every field, including the joined descriptions and plan code, is overwritten from the
        ' result, replacing whatever the setters or nuevoItem_Comprobante_Compra left. The id goes
        ' through obtenerNumeroNoNulo while the rest go through obtenerValorNoNulo.
        v_id_item_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_comprobante_compra"))
        v_can_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_comprobante_compra"))
        v_imp_neto_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_item_comprobante_compra"))
        v_porc_iva_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_item_comprobante_compra"))
        v_imp_int_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_int_item_comprobante_compra"))
        v_porc_desc_item_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_desc_item_comprobante_compra"))
        v_fk_id_comprobante_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_compra"))
        v_fk_id_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_imputacion_item_compra"))
        v_des_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_compra"))
        v_fk_id_tipo_no_gravado_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_no_gravado_compra"))
        v_des_tipo_no_gravado_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_no_gravado_compra"))
        v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        v_cod_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_plan_de_cuenta"))

    End Sub

    ''' <summary>
    ''' Typed getters parse the stored text on every call and throw InvalidCastException when it is
    ''' empty, as it is right after nuevoItem_Comprobante_Compra.
    ''' </summary>
    Public Function getfk_id_plan_de_cuenta() As Long
        getfk_id_plan_de_cuenta = CLng(v_fk_id_plan_de_cuenta)
    End Function

    Public Function getdes_plan_de_cuenta() As String
        getdes_plan_de_cuenta = v_des_plan_de_cuenta
    End Function

    Public Function getcod_plan_de_cuenta() As String
        getcod_plan_de_cuenta = v_cod_plan_de_cuenta
    End Function

    Public Function getid_item_comprobante_compra() As Long
        getid_item_comprobante_compra = CLng(v_id_item_comprobante_compra)
    End Function

    ''' <summary>
    ''' CDbl parses with the current culture, the same way guardarItem_Comprobante_Compra reads this
    ''' text before writing it.
    ''' </summary>
    Public Function getimp_neto_item_comprobante_compra() As Double
        getimp_neto_item_comprobante_compra = CDbl(v_imp_neto_item_comprobante_compra)
    End Function
    Public Function getcan_item_comprobante_compra() As Double
        getcan_item_comprobante_compra = CDbl(v_can_item_comprobante_compra)
    End Function

    Public Function getimp_int_item_comprobante_compra() As Double
        getimp_int_item_comprobante_compra = CDbl(v_imp_int_item_comprobante_compra)
    End Function

    Public Function getporc_desc_item_comprobante_compra() As Double
        getporc_desc_item_comprobante_compra = CDbl(v_porc_desc_item_comprobante_compra)
    End Function

    Public Function getporc_iva_item_comprobante_compra() As Double
        getporc_iva_item_comprobante_compra = CDbl(v_porc_iva_item_comprobante_compra)
    End Function

    Public Function getfk_id_comprobante_compra() As Long
        getfk_id_comprobante_compra = CLng(v_fk_id_comprobante_compra)
    End Function

    Public Function getfk_id_cuenta_imputacion_item_compra() As Long
        getfk_id_cuenta_imputacion_item_compra = CLng(v_fk_id_cuenta_imputacion_item_compra)
    End Function

    Public Function getdes_cuenta_imputacion_item_compra() As String
        getdes_cuenta_imputacion_item_compra = v_des_cuenta_imputacion_item_compra
    End Function

    ''' <summary>
    ''' nuevoItem_Comprobante_Compra stores an empty string here, and CLng throws
    ''' InvalidCastException on it, so this getter only works once a type id has been set or loaded.
    ''' </summary>
    Public Function getfk_id_tipo_no_gravado_compra() As Long
        getfk_id_tipo_no_gravado_compra = CLng(v_fk_id_tipo_no_gravado_compra)
    End Function

    Public Function getdes_tipo_no_gravado_compra() As String
        getdes_tipo_no_gravado_compra = v_des_tipo_no_gravado_compra
    End Function

    ''' <summary>
    ''' Returns the stored Double directly, without the parsing done by the text-backed getters.
    ''' </summary>
    Public Function getimporteNeto() As Double
        getimporteNeto = v_importeNeto
    End Function

    Public Function getimporteIVA() As Double
        getimporteIVA = v_importeIVA
    End Function

    Public Function getimporteDescuentoRecargo() As Double
        getimporteDescuentoRecargo = v_importeDescuentoRecargo
    End Function

    Public Function getimporteImpuestosInternos() As Double
        getimporteImpuestosInternos = v_importeImpuestosInternos
    End Function

    Public Function getimporteTotal() As Double
        getimporteTotal = v_importeTotal
    End Function

    ''' <summary>
    ''' Returns True when at least one item row references the given imputation account id, judged
    ''' by estaVacio on the result. Whole matching rows are fetched even though only their presence
    ''' is used, and the answer is taken before the connection is closed.
    ''' </summary>
    Public Function existeCuentaImputacion_en_Item(ByVal idCuentaImputacion As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Items_Comprobantes_Compras "
        query &= "WHERE (fk_id_cuenta_imputacion_item_compra = " & idCuentaImputacion & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeCuentaImputacion_en_Item = False
        Else
            existeCuentaImputacion_en_Item = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same check as existeCuentaImputacion_en_Item, but on the non-taxed type column. Items stored
    ''' with Null there never match, because a Null column is not equal to any id.
    ''' </summary>
    Public Function existeTipoNoGravado_en_Item(ByVal idTipoNoGravadoCompra As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Items_Comprobantes_Compras "
        query &= "WHERE (fk_id_tipo_no_gravado_compra = " & idTipoNoGravadoCompra & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            existeTipoNoGravado_en_Item = False
        Else
            existeTipoNoGravado_en_Item = True
        End If

        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes every item of the given voucher in one statement and returns eliminacion's result;
    ''' items of other vouchers are untouched.
    ''' </summary>
    Public Function eliminarItem_Comprobante_Compra_x_idComprobanteCompra(ByVal idComprobanteCompra As Long) As Boolean
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Items_Comprobantes_Compras "
        query &= "WHERE (fk_id_comprobante_compra = " & idComprobanteCompra & ") "

        eliminarItem_Comprobante_Compra_x_idComprobanteCompra = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function

End Class
