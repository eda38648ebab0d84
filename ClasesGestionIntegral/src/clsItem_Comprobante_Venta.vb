' Keeps one sale-voucher item as text fields and moves it to and from the
' Items_Comprobantes_Ventas table through clsConectarPostgreSQL. Before
' guardarItem_Comprobante_Venta runs, every field that goes into the INSERT must hold text that
' converts, so the caller clears the fields with nuevoItem_Comprobante_Venta and then fills them
' through the set methods. The INSERT converts each string to a number or boolean as it is built.
' getItem_Comprobante_Venta does the reverse: it loads one row, joined with its imputation-account
' and chart-of-accounts descriptions, into the same text fields, and the typed get methods convert
' that text when they return it. Every database method builds its SQL in the shared query field,
' creates a new connection object, runs one statement and closes it.
Imports ClasesConexionGestionIntegral
Imports System.Globalization
Public Class clsItem_Comprobante_Venta

    'Objetos que necesita para trabajar
    Private util As New clsUtilidades
    Private MensajedeError As String
    ''' <summary>
    ''' Holds the SQL text of the last statement built by any method of this instance; each method
    ''' overwrites it from scratch before running it.
    ''' </summary>
    Private query As String

    'Variables que definen la clase 
    Private v_id_item_comprobante_venta As String
    ''' <summary>
    ''' Every column is kept as text, whatever its database type. The set methods store the caller's
    ''' strings unchanged, and conversion happens only when the INSERT is built or when a typed get
    ''' method returns.
    ''' </summary>
    Private v_can_item_comprobante_venta As String
    Private v_imp_neto_item_comprobante_venta As String
    Private v_porc_iva_item_comprobante_venta As String
    Private v_imp_int_item_comprobante_venta As String
    Private v_porc_desc_item_comprobante_venta As String
    Private v_fk_id_comprobante_venta As String
    Private v_fk_id_cuenta_imputacion_item_venta As String
    ''' <summary>
    ''' This description, like v_des_plan_de_cuenta, is filled only by getItem_Comprobante_Venta
    ''' from the joined tables and is never written by the INSERT.
    ''' </summary>
    Private v_des_cuenta_imputacion_item_venta As String
    Private v_costo_item_comprobante_venta As String
    Private v_imp_moneda_costo_item_comprobante_venta As String
    Private v_fk_id_plan_de_cuenta As String
    Private v_des_plan_de_cuenta As String
    Private v_fk_id_alicuota_iva As String
    Private v_fk_id_actividad_liquidacion_dgr As String
    Private v_fk_id_actividad_liquidacion_iva As String
    Private v_resaltar_item As String

    Private v_importeNeto As Double
    Private v_importeIVA As Double
    Private v_importeDescuentoRecargo As Double
    Private v_importeImpuestosInternos As Double
    Private v_importeTotal As Double
    Private v_fk_id_tributo As String

    'Metodos de la clase  
    'Constructor
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Resets the fields for a new item. Only fk_id_tributo ("0") and resaltar_item ("False") get
    ''' defaults that already convert in guardarItem_Comprobante_Venta. Every other field the INSERT
    ''' uses becomes an empty string, and CDbl or CLng of an empty string throws
    ''' InvalidCastException, so those fields must be set before saving. The two description fields
    ''' are left as they were.
    ''' </summary>
    Public Sub nuevoItem_Comprobante_Venta()
        v_fk_id_alicuota_iva = ""
        v_fk_id_tributo = "0"
        v_costo_item_comprobante_venta = ""
        v_fk_id_plan_de_cuenta = ""
        v_id_item_comprobante_venta = ""
        v_can_item_comprobante_venta = ""
        v_imp_neto_item_comprobante_venta = ""
        v_imp_int_item_comprobante_venta = ""
        v_fk_id_comprobante_venta = ""
        v_fk_id_cuenta_imputacion_item_venta = ""
        v_porc_iva_item_comprobante_venta = ""
        v_porc_desc_item_comprobante_venta = ""
        v_imp_moneda_costo_item_comprobante_venta = ""
        v_fk_id_actividad_liquidacion_dgr = ""
        v_fk_id_actividad_liquidacion_iva = ""
        v_resaltar_item = "False"

    End Sub

    'Funcion para almacenar en la base de datos las variables de la clase   
    Public Function guardarItem_Comprobante_Venta() As Boolean
        ' The connection object is created here but opened only after the SQL is built, so a value
        ' that fails to convert in the VALUES part throws before any connection is opened.
        conPostgreSQL = New clsConectarPostgreSQL

        ' The id column is not in the column list, so its value comes from the column's default in
        ' the table.
        query = "INSERT INTO Items_Comprobantes_Ventas "
        query = query & "(can_item_comprobante_venta, "
        query = query & "porc_iva_item_comprobante_venta, "
        query = query & "imp_neto_item_comprobante_venta, "
        query = query & "imp_int_item_comprobante_venta, "
        query = query & "costo_item_comprobante_venta, "
        query = query & "imp_moneda_costo_item_comprobante_venta, "
        query = query & "porc_desc_item_comprobante_venta, "
        query = query & "resaltar_item, "
        query = query & "fk_id_alicuota_iva, "
        query = query & "fk_id_tributo, "
        query = query & "fk_id_actividad_liquidacion_dgr, "
        query = query & "fk_id_actividad_liquidacion_iva, "
        query = query & "fk_id_comprobante_venta, "
        query = query & "fk_id_cuenta_imputacion_item_venta, "
        query = query & "fk_id_plan_de_cuenta) "
        ' Each amount is parsed by CDbl in the current culture and written back with
        ' InvariantCulture, so the SQL always uses a dot. For example, under a decimal-comma
        ' culture, "12,5" becomes 12.5 and is sent as 12.5. Sending "12,5" would read as two
        ' values and break the column count.
        query = query & "VALUES (" & CDbl(v_can_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_porc_iva_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_neto_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_int_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_costo_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_imp_moneda_costo_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        query = query & CDbl(v_porc_desc_item_comprobante_venta).ToString(CultureInfo.InvariantCulture) & ", "
        ' CBool("False") yields False, which concatenates as the text False, a boolean literal
        ' PostgreSQL accepts. A string that is neither a boolean word nor a number makes CBool
        ' throw.
        query = query & CBool(v_resaltar_item) & ", "
        ' Foreign keys pass through CLng, so only a whole number reaches the SQL: "7" gives 7 and
        ' "3.6" rounds to 4. An empty string throws here, while fk_id_tributo converts even when
        ' left at its default "0".
        query = query & CLng(v_fk_id_alicuota_iva) & ", "
        query = query & CLng(v_fk_id_tributo) & ", "
        query = query & CLng(v_fk_id_actividad_liquidacion_dgr) & ", "
        query = query & CLng(v_fk_id_actividad_liquidacion_iva) & ", "
        query = query & CLng(v_fk_id_comprobante_venta) & ", "
        query = query & CLng(v_fk_id_cuenta_imputacion_item_venta) & ", "
        query = query & CLng(v_fk_id_plan_de_cuenta) & ") "

        conPostgreSQL.openConection("")
        ' The result of insercion becomes the function's return value; the connection is closed
        ' afterwards.
        guardarItem_Comprobante_Venta = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()
    End Function

    'Funciones para setear errores 
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    'Funciones para modificar las variables correspondientes a la clase  
    Public Sub setfk_id_plan_de_cuenta(ByVal fk_id_plan_de_cuenta As String)
        ' The set methods store the text as given, without checks. A bad value only fails later,
        ' when guardarItem_Comprobante_Venta or a typed get method converts it.
        Me.v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub
    Public Sub setimp_neto_item_comprobante_venta(ByVal imp_neto_item_comprobante_venta As String)
        Me.v_imp_neto_item_comprobante_venta = imp_neto_item_comprobante_venta
    End Sub
    Public Sub setimp_int_item_comprobante_venta(ByVal imp_int_item_comprobante_venta As String)
        Me.v_imp_int_item_comprobante_venta = imp_int_item_comprobante_venta
    End Sub
    Public Sub setporc_desc_item_comprobante_venta(ByVal porc_desc_item_comprobante_venta As String)
        Me.v_porc_desc_item_comprobante_venta = porc_desc_item_comprobante_venta
    End Sub
    Public Sub setcan_item_comprobante_venta(ByVal can_item_comprobante_venta As String)
        Me.v_can_item_comprobante_venta = can_item_comprobante_venta
    End Sub
    Public Sub setfk_id_comprobante_venta(ByVal fk_id_comprobante_venta As String)
        Me.v_fk_id_comprobante_venta = fk_id_comprobante_venta
    End Sub
    Public Sub setfk_id_cuenta_imputacion_item_venta(ByVal fk_id_cuenta_imputacion_item_venta As String)
        Me.v_fk_id_cuenta_imputacion_item_venta = fk_id_cuenta_imputacion_item_venta
    End Sub
    Public Sub setporc_iva_item_comprobante_venta(ByVal porc_iva_item_comprobante_venta As String)
        Me.v_porc_iva_item_comprobante_venta = porc_iva_item_comprobante_venta
    End Sub
    Public Sub setcosto_item_comprobante_venta(ByVal costo_item_comprobante_venta As String)
        Me.v_costo_item_comprobante_venta = costo_item_comprobante_venta
    End Sub
    Public Sub setimp_moneda_costo_item_comprobante_venta(ByVal imp_moneda_costo_item_comprobante_venta As String)
        Me.v_imp_moneda_costo_item_comprobante_venta = imp_moneda_costo_item_comprobante_venta
    End Sub
    Public Sub setfk_id_actividad_liquidacion_iva(ByVal fk_id_actividad_liquidacion_iva As String)
        Me.v_fk_id_actividad_liquidacion_iva = fk_id_actividad_liquidacion_iva
    End Sub
    Public Sub setfk_id_actividad_liquidacion_dgr(ByVal fk_id_actividad_liquidacion_dgr As String)
        Me.v_fk_id_actividad_liquidacion_dgr = fk_id_actividad_liquidacion_dgr
    End Sub
    Public Sub setresaltar_item(ByVal resaltar_item As String)
        Me.v_resaltar_item = resaltar_item
    End Sub
    Public Sub setfk_id_tributo(ByVal fk_id_tributo As String)
        Me.v_fk_id_tributo = fk_id_tributo
    End Sub

    Public Sub setfk_id_alicuota_iva(ByVal fk_id_alicuota_iva As String)
        Me.v_fk_id_alicuota_iva = fk_id_alicuota_iva
    End Sub
    ''' <summary>
    ''' Loads one item by its id into the fields. Because the id parameter is a Long, only a number
    ''' is placed in the SQL.
    ''' </summary>
    Public Sub getItem_Comprobante_Venta(ByVal id_item_comprobante_venta As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT icv.id_item_comprobante_venta, "
        query = query & "icv.can_item_comprobante_venta, "
        query = query & "icv.porc_iva_item_comprobante_venta, "
        query = query & "icv.imp_neto_item_comprobante_venta, "
        query = query & "icv.imp_int_item_comprobante_venta, "
        query = query & "icv.fk_id_tributo, "
        query = query & "icv.costo_item_comprobante_venta, "
        query = query & "icv.imp_moneda_costo_item_comprobante_venta, "
        query = query & "icv.porc_desc_item_comprobante_venta, "
        query = query & "icv.fk_id_plan_de_cuenta, "
        query = query & "icv.fk_id_alicuota_iva, "
        query = query & "icv.resaltar_item, "
        query = query & "icv.fk_id_actividad_liquidacion_dgr, "
        query = query & "icv.fk_id_actividad_liquidacion_iva, "
        query = query & "icv.fk_id_comprobante_venta, "
        query = query & "icv.fk_id_cuenta_imputacion_item_venta, "
        query = query & "ciiv.des_cuenta_imputacion_item_venta, "
        query = query & "pc.des_plan_de_cuenta "
        ' The comma-separated FROM plus the WHERE conditions act as inner joins. The row comes
        ' back only when both its chart-of-accounts key and its imputation-account key match
        ' existing rows.
        query = query & "FROM Items_Comprobantes_Ventas AS icv, "
        query = query & "Cuentas_Imputacion_Items_Ventas AS ciiv, "
        query = query & "planes_de_cuentas AS pc "
        query = query & "WHERE icv.fk_id_plan_de_cuenta = pc.id_plan_de_cuenta "
        query = query & "AND icv.fk_id_cuenta_imputacion_item_venta = ciiv.id_cuenta_imputacion_item_venta "
        query = query & "AND icv.id_item_comprobante_venta = " & id_item_comprobante_venta & " "

        ' The query runs and the connection is closed before any getCampo call, so every field
        ' below is read from conPostgreSQL after closeConection.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' The id, costo and imp_moneda_costo columns go through obtenerNumeroNoNulo and all others
        ' through obtenerValorNoNulo. Each result is stored as text, just as the set methods would
        ' store it.
        v_id_item_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_item_comprobante_venta"))
        v_can_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("can_item_comprobante_venta"))
        v_imp_neto_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_neto_item_comprobante_venta"))
        v_porc_iva_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_iva_item_comprobante_venta"))
        v_imp_int_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("imp_int_item_comprobante_venta"))
        v_costo_item_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("costo_item_comprobante_venta"))
        v_imp_moneda_costo_item_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda_costo_item_comprobante_venta"))
        v_porc_desc_item_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("porc_desc_item_comprobante_venta"))
        v_fk_id_tributo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tributo"))
        v_fk_id_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_comprobante_venta"))
        v_fk_id_alicuota_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_alicuota_iva"))
        v_fk_id_cuenta_imputacion_item_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_imputacion_item_venta"))
        v_des_cuenta_imputacion_item_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_venta"))
        v_fk_id_actividad_liquidacion_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_actividad_liquidacion_iva"))
        v_fk_id_actividad_liquidacion_dgr = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_actividad_liquidacion_dgr"))
        v_fk_id_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_des_plan_de_cuenta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_plan_de_cuenta"))
        v_resaltar_item = util.obtenerValorNoNulo(conPostgreSQL.getCampo("resaltar_item"))
    End Sub

    'Funciones para obtener las variables de la clase 
    Public Function getfk_id_tributo() As String
        ' Returns the stored text as is, so the default "0" from nuevoItem_Comprobante_Venta comes
        ' back unchanged.
        Return v_fk_id_tributo
    End Function
    ''' <summary>
    ''' The typed get methods convert the stored text implicitly on return: "7" gives 7, while an
    ''' empty string, as left by nuevoItem_Comprobante_Venta, throws InvalidCastException.
    ''' </summary>
    Public Function getfk_id_plan_de_cuenta() As Long
        Return v_fk_id_plan_de_cuenta
    End Function
    Public Function getdes_plan_de_cuenta() As String
        Return v_des_plan_de_cuenta
    End Function
    Public Function getfk_id_alicuota_iva() As Long
        Return v_fk_id_alicuota_iva
    End Function
    Public Function getid_item_comprobante_venta() As Long
        Return v_id_item_comprobante_venta
    End Function
    ''' <summary>
    ''' The Double getters parse the text in the current culture, the same way CDbl does in
    ''' guardarItem_Comprobante_Venta.
    ''' </summary>
    Public Function getimp_neto_item_comprobante_venta() As Double
        Return v_imp_neto_item_comprobante_venta
    End Function
    Public Function getcan_item_comprobante_venta() As Double
        Return v_can_item_comprobante_venta
    End Function
    Public Function getimp_int_item_comprobante_venta() As Double
        Return v_imp_int_item_comprobante_venta
    End Function
    Public Function getporc_desc_item_comprobante_venta() As Double
        Return v_porc_desc_item_comprobante_venta
    End Function
    Public Function getporc_iva_item_comprobante_venta() As Double
        Return v_porc_iva_item_comprobante_venta
    End Function

    Public Function getfk_id_comprobante_venta() As Long
        Return v_fk_id_comprobante_venta
    End Function
    Public Function getfk_id_actividad_liquidacion_dgr() As Long
        Return v_fk_id_actividad_liquidacion_dgr
    End Function
    Public Function getfk_id_actividad_liquidacion_iva() As Long
        Return v_fk_id_actividad_liquidacion_iva
    End Function

    Public Function getfk_id_cuenta_imputacion_item_venta() As Long
        Return v_fk_id_cuenta_imputacion_item_venta
    End Function
    Public Function getdes_cuenta_imputacion_item_venta() As String
        Return v_des_cuenta_imputacion_item_venta
    End Function
    ''' <summary>
    ''' Unlike the other amount getters, costo and imp_moneda_costo return the raw text without any
    ''' conversion.
    ''' </summary>
    Public Function getcosto_item_comprobante_venta() As String
        Return v_costo_item_comprobante_venta
    End Function
    Public Function getimp_moneda_costo_item_comprobante_venta() As String
        Return v_imp_moneda_costo_item_comprobante_venta
    End Function
    Public Function getresaltar_item() As String
        Return v_resaltar_item
    End Function
    Public Function getimporteNeto() As Double
        Return v_importeNeto
    End Function
    Public Function getimporteIVA() As Double
        Return v_importeIVA
    End Function
    Public Function getimporteDescuentoRecargo() As Double
        Return v_importeDescuentoRecargo
    End Function
    Public Function getimporteImpuestosInternos() As Double
        Return v_importeImpuestosInternos
    End Function
    Public Function getimporteTotal() As Double
        Return v_importeTotal
    End Function
    ''' <summary>
    ''' Reports whether at least one item row references the given imputation account. It returns
    ''' False when estaVacio says the result is empty and True otherwise. SELECT * fetches every
    ''' matching row just for this test.
    ''' </summary>
    Public Function existeCuentaImputacion_en_Item(ByVal idCuentaImputacion As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Items_Comprobantes_Ventas "
        query = query & "WHERE (fk_id_cuenta_imputacion_item_venta = " & idCuentaImputacion & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existeCuentaImputacion_en_Item = False
        Else
            existeCuentaImputacion_en_Item = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Same pattern as existeCuentaImputacion_en_Item, checking the chart-of-accounts foreign key
    ''' instead. The result is read before the connection is closed.
    ''' </summary>
    Public Function existePlanDeCuenta_en_Item(ByVal idPC As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query = query & "FROM Items_Comprobantes_Ventas "
        query = query & "WHERE (fk_id_plan_de_cuenta = " & idPC & ") "

        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() = True Then
            existePlanDeCuenta_en_Item = False
        Else
            existePlanDeCuenta_en_Item = True
        End If
        conPostgreSQL.closeConection()
    End Function
    ''' <summary>
    ''' Deletes every item belonging to the given voucher in one statement, not a single item, and
    ''' returns the result of eliminacion. A voucher with no items matches no rows.
    ''' </summary>
    Public Function eliminarItem_Comprobante_Venta_x_idComprobanteVenta(ByVal idComprobanteVenta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query = query & "FROM Items_Comprobantes_Ventas "
        query = query & "WHERE (fk_id_comprobante_venta = " & idComprobanteVenta & ") "

        eliminarItem_Comprobante_Venta_x_idComprobanteVenta = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()
    End Function
End Class
