' Reads and writes rows of Comprobantes_Ventas in PostgreSQL, keeping one sales document's columns
' as String fields. Setters fill those fields and getters return them. The write methods
' (guardarComprobante_Venta and the two actualizar methods) turn the fields into SQL literals with
' CLng, CDbl and CBool, so a caller must set every field a write uses before calling it. The
' loaders, led by getComprobante_Venta, work the other way and fill the fields from one joined
' row. Every database method puts a new clsConectarPostgreSQL in the shared conPostgreSQL
' variable, runs one statement and closes it; several checks also leave a message in
' MensajedeError and an id in v_id_comprobante_venta for the caller to read.
Imports ClasesConexionGestionIntegral

''' <summary>
''' One instance holds one document at a time. Each loader overwrites only the fields it reads and
''' leaves the rest as they were, so values from an earlier load or set call can remain in the
''' object and reach a later save.
''' </summary>
Public Class clsComprobante_Venta

    ''' <summary>
    ''' Every fetched column passes through one of this object's conversions (obtenerValorNoNulo,
    ''' obtenerNumeroNoNulo or obtenerFechaNoNulo) before a loader stores it in a field.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Only some checks set this message: the duplicate checks on a match, and the anulación and
    ''' per-client checks on a miss. No check clears it on the opposite result, so an old message
    ''' stays until limpiarMensajedeError runs. A caller that shows the message after a check should
    ''' clear it before the check. Until a check sets it, it is Nothing.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' Each database method starts this text again with a plain assignment and extends it with
    ''' &amp;=. Between calls it holds the last statement that was built.
    ''' </summary>
    Dim query As String

    ''' <summary>
    ''' Every column is held as a String, including ids, amounts, flags and dates. Ids, amounts and
    ''' flags are converted to their SQL form only when a write method builds its statement, so a
    ''' value that cannot be converted makes that method throw, not the setter. The date setters are
    ''' the exception: they parse their input at once.
    ''' </summary>
    Dim v_id_comprobante_venta As String
    ''' <summary>
    ''' When set through their setters, the three document dates hold text in the form yyyy-MM-dd
    ''' HH:mm:ss. When a loader fills them, they hold whatever util.obtenerValorNoNulo returns. In
    ''' both cases the writes quote them as they are.
    ''' </summary>
    Dim v_fec_comprobante_venta As String
    Dim v_fec_contab_comprobante_venta As String
    Dim v_fec_venc_comprobante_venta As String
    Dim v_nro_suc_comprobante_venta As String
    Dim v_nro_comprobante_venta As String
    ''' <summary>
    ''' Holds 'activo' or 'anulado' when set by the two fixed setters. setestado_comprobante_venta
    ''' accepts any text, which is saved with its apostrophes doubled.
    ''' </summary>
    Dim v_estado_comprobante_venta As String
    Dim v_nro_remito_comprobante_venta As String
    Dim v_orden_compra_comprobante_venta As String
    Dim v_obs_comprobante_venta As String
    Dim v_nota_comprobante_venta As String
    ''' <summary>
    ''' Only the three fixed setters assign this field, with 'pago', 'impago' or 'parcial'. A loader
    ''' may assign it from the row, and nuevoComprobante_Venta leaves it empty.
    ''' </summary>
    Dim v_pago_comprobante_venta As String
    Dim v_fk_id_tipo_comprobante_venta As String
    Dim v_fk_id_cliente As String
    Dim v_fk_id_condicion_venta As String
    Dim v_porc_desc_comprobante_venta As String

    ''' <summary>
    ''' Client columns that the loaders read through the Clientes join. No write method in this
    ''' class stores them.
    ''' </summary>
    Dim v_raz_soc_cliente As String
    Dim v_doc_cliente As String

    ''' <summary>
    ''' From here on, some fields are written back by the save and update methods: stock,
    ''' incluir_en_reparto, genera_cta_cte, operario, depósito, domicilio, visado, estadistica,
    ''' provincia, vendedor and porcentaje_comision. The rest are descriptions and flags of joined
    ''' rows, kept only so that getters can return them.
    ''' </summary>
    Dim v_des_condicion_venta As String
    Dim v_porcentaje_comision As String
    Dim v_des_tipo_comprobante_venta As String
    Dim v_stock As String
    Dim v_incluir_en_reparto As String
    Dim v_en_cuenta_corriente_suma As String
    Dim v_letra As String
    Dim v_es_NC As String
    Dim v_es_recibo As String
    Dim v_es_ctacte As String
    Dim v_nro_comprobante_citiventas As String
    Dim v_fk_id_operario As String
    Dim v_des_operario As String
    Dim v_des_vendedor As String
    Dim v_genera_cta_cte As String
    Dim v_fk_id_producto_deposito As String
    Dim v_des_producto_deposito As String
    Dim v_fk_id_cliente_domicilio As String
    Dim v_visado As String
    Dim v_estadistica As String
    Dim v_fk_id_provincia As String
    Dim v_fk_id_vendedor As String
    Dim v_es_FCE As String
    Dim v_es_ND As String
    Dim v_requiere_cuit As String

    ''' <summary>
    ''' Except for v_fk_id_moneda and v_imp_moneda_comprobante_venta, which the writes store, this
    ''' class never writes these fields. Only getComprobante_Venta_Electronico fills them, and
    ''' getComprobante_Venta_Relacionado fills the requiere_cuit, documento-code and
    ''' moneda-description ones as well.
    ''' </summary>
    Dim v_fec_servicio_desde As String
    Dim v_fec_servicio_hasta As String
    Dim v_fec_pago As String
    Dim v_es_comprobante_rechazado As String
    Dim v_fk_id_moneda As String
    Dim v_fk_id_concepto_incluido As String
    Dim v_des_moneda As String
    Dim v_cod_moneda As String
    Dim v_imp_moneda As String
    Dim v_des_concepto_incluido As String
    Dim v_cod_concepto_incluido As String
    Dim v_cod_tipo_documento As String
    Dim v_cae As String
    Dim v_tipo_fce As String
    Dim v_imp_moneda_comprobante_venta As String

    ''' <summary>
    ''' Prepares the object for a new document. Only a few fields get usable values: moneda 1 with
    ''' rate 1, vendedor 0, visado False and estadistica True. Every other field listed here becomes
    ''' an empty string, which CLng, CDbl and CBool reject. So before guardarComprobante_Venta the
    ''' caller must set each date, number, id and flag that the INSERT converts, including provincia
    ''' and descuento, which are emptied here. Fields not listed, such as the electronic ones,
    ''' v_raz_soc_cliente and v_doc_cliente, keep their previous values.
    ''' </summary>
    Public Sub nuevoComprobante_Venta()

        v_imp_moneda_comprobante_venta = "1"
        v_fk_id_moneda = "1"
        v_fk_id_vendedor = "0"
        v_fk_id_provincia = ""
        v_visado = "False"
        v_estadistica = "True"
        v_fk_id_cliente_domicilio = ""
        v_incluir_en_reparto = ""
        v_genera_cta_cte = ""
        v_des_vendedor = ""
        v_porc_desc_comprobante_venta = ""

        v_id_comprobante_venta = ""
        v_fec_comprobante_venta = ""
        v_fec_venc_comprobante_venta = ""
        v_nro_suc_comprobante_venta = ""
        v_estado_comprobante_venta = ""
        v_des_tipo_comprobante_venta = ""
        v_nro_comprobante_venta = ""
        v_pago_comprobante_venta = ""
        v_fk_id_operario = ""
        v_fk_id_cliente = ""
        v_fk_id_condicion_venta = ""
        v_fk_id_tipo_comprobante_venta = ""
        v_fk_id_producto_deposito = ""
        v_nro_remito_comprobante_venta = ""
        v_obs_comprobante_venta = ""
        v_nota_comprobante_venta = ""
        v_fec_contab_comprobante_venta = ""
        v_orden_compra_comprobante_venta = ""
        v_porcentaje_comision = ""
        v_stock = ""

    End Sub
    ''' <summary>
    ''' Inserts the held fields as a new row and returns the Boolean that conPostgreSQL.insercion
    ''' reports. The id column is not in the column list, so the database assigns it, and this
    ''' method does not read the new id back into v_id_comprobante_venta.
    ''' </summary>
    Public Function guardarComprobante_Venta() As Boolean
        Dim estado As Boolean

        ' The open, run one statement, close sequence here is repeated by every database method
        ' below. Each call replaces whatever object conPostgreSQL held before.
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' There are 28 columns, and the values built below follow them in the same order one by
        ' one. Adding or moving a column means changing both lists at the same position.
        query = "INSERT INTO Comprobantes_Ventas "
        query &= "(fec_comprobante_venta, "
        query &= "fec_contab_comprobante_venta, "
        query &= "fec_venc_comprobante_venta, "
        query &= "nro_comprobante_venta, "
        query &= "nro_suc_comprobante_venta, "
        query &= "estado_comprobante_venta, "
        query &= "pago_comprobante_venta, "
        query &= "nro_remito_comprobante_venta, "
        query &= "orden_compra_comprobante_venta, "
        query &= "obs_comprobante_venta, "
        query &= "nota_comprobante_venta, "
        query &= "stock, "
        query &= "incluir_en_reparto, "
        query &= "visado, "
        query &= "estadistica, "
        query &= "genera_cta_cte, "
        query &= "porcentaje_comision, "
        query &= "porc_desc_comprobante_venta, "
        query &= "imp_moneda_comprobante_venta, "
        query &= "fk_id_moneda, "
        query &= "fk_id_provincia, "
        query &= "fk_id_producto_deposito, "
        query &= "fk_id_operario, "
        query &= "fk_id_vendedor, "
        query &= "fk_id_tipo_comprobante_venta, "
        query &= "fk_id_cliente_domicilio, "
        query &= "fk_id_cliente, "
        query &= "fk_id_condicion_venta) "
        ' Dates are placed between single quotes exactly as stored. Their setters have already
        ' rewritten them with CDate and Format, so they get no apostrophe doubling.
        query &= "VALUES ('" & v_fec_comprobante_venta & "', "
        query &= "'" & v_fec_contab_comprobante_venta & "', "
        query &= "'" & v_fec_venc_comprobante_venta & "', "
        ' A document number of zero is written as SQL Null, not 0: '0' gives Null and '1532' gives
        ' 1532. existeComprobanteNoImpreso and esComprobanteElectronicoSinValidar find such rows
        ' through their NULL number, and actualizarNumeroComprobanteVenta can give them a number
        ' later. An empty field throws at CLng before this test is reached.
        If CLng(v_nro_comprobante_venta) = 0 Then
            query &= "Null, "
        Else
            query &= CLng(v_nro_comprobante_venta) & ", "
        End If

        ' The sucursal has no Null path. It must hold numeric text, and an empty value throws
        ' here.
        query &= CLng(v_nro_suc_comprobante_venta) & ", "

        ' Free-text columns are quoted with every apostrophe doubled, so it's late becomes 'it''s
        ' late' and stays a single literal in the VALUES list. Estado, pago, remito, orden de
        ' compra, observation and note all follow this rule.
        query &= "'" & Replace(v_estado_comprobante_venta, "'", "''") & "', "

        query &= "'" & Replace(v_pago_comprobante_venta, "'", "''") & "', "

        query &= "'" & Replace(v_nro_remito_comprobante_venta, "'", "''") & "', "

        query &= "'" & Replace(v_orden_compra_comprobante_venta, "'", "''") & "', "

        query &= "'" & Replace(v_obs_comprobante_venta, "'", "''") & "', "

        query &= "'" & Replace(v_nota_comprobante_venta, "'", "''") & "', "

        ' Concatenating a CBool result produces the text True or False, which PostgreSQL reads as
        ' boolean literals. The field must hold text CBool accepts, such as True, False or a
        ' number; empty text throws.
        query &= CBool(v_stock) & ", "

        query &= CBool(v_incluir_en_reparto) & ", "

        query &= CBool(v_visado) & ", "

        query &= CBool(v_estadistica) & ", "

        query &= CBool(v_genera_cta_cte) & ", "
        ' InvariantCulture keeps a dot as the decimal separator, so 12.5 is written 12.5 even
        ' where the current culture would write 12,5. With a comma, the amount would split into
        ' two items of the comma-separated VALUES list. CDbl itself still reads the field with the
        ' current culture, so the stored text must follow that culture.
        query &= CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_porc_desc_comprobante_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= CDbl(v_imp_moneda_comprobante_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' All nine foreign keys go through CLng. An empty or non-numeric id throws
        ' InvalidCastException before the insert runs; unlike the document number, none of them
        ' can become Null.
        query &= CLng(v_fk_id_moneda) & ", "
        query &= CLng(v_fk_id_provincia) & ", "
        query &= CLng(v_fk_id_producto_deposito) & ", "
        query &= CLng(v_fk_id_operario) & ", "
        query &= CLng(v_fk_id_vendedor) & ", "
        query &= CLng(v_fk_id_tipo_comprobante_venta) & ", "
        query &= CLng(v_fk_id_cliente_domicilio) & ", "
        query &= CLng(v_fk_id_cliente) & ", "
        query &= CLng(v_fk_id_condicion_venta) & ") "

        ' The result of insercion is returned unchanged. This method does not copy any error text
        ' into MensajedeError.
        estado = conPostgreSQL.insercion(query)

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Returns the last message a check left, or Nothing if no check has set one since the object
    ''' was created.
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function
    ''' <summary>
    ''' Sets the message to an empty string instead of Nothing, so a caller can test for emptiness
    ''' after clearing.
    ''' </summary>
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub
    ''' <summary>
    ''' Like the other plain setters, this one stores the text without validating it; conversion
    ''' happens only when a write builds its SQL.
    ''' </summary>
    Public Sub setstock(ByVal stock As String)
        v_stock = stock
    End Sub
    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        v_fk_id_operario = fk_id_operario
    End Sub
    Public Sub setnro_suc_comprobante_venta(ByVal nro_suc_comprobante_venta As String)
        v_nro_suc_comprobante_venta = nro_suc_comprobante_venta
    End Sub
    Public Sub setfk_id_cliente_domicilio(ByVal fk_id_cliente_domicilio As String)
        v_fk_id_cliente_domicilio = fk_id_cliente_domicilio
    End Sub
    ''' <summary>
    ''' To mark a document as unnumbered, pass '0' for guardarComprobante_Venta, which turns zero
    ''' into Null. For the two actualizar methods pass 'Null' in any letter case, because their
    ''' valorNumericoSQL writes '0' as the number 0.
    ''' </summary>
    Public Sub setnro_comprobante_venta(ByVal nro_comprobante_venta As String)
        v_nro_comprobante_venta = nro_comprobante_venta
    End Sub
    Public Sub setestado_comprobante_venta(ByVal estado As String)
        v_estado_comprobante_venta = estado
    End Sub
    Public Sub setvisado(ByVal visado As String)
        v_visado = visado
    End Sub
    Public Sub setestadistica(ByVal estadistica As String)
        v_estadistica = estadistica
    End Sub
    ''' <summary>
    ''' The fixed state setters keep the stored text equal to the words that
    ''' anularComprobante_Venta, activarComprobante_Venta and the activo/anulado checks compare
    ''' against.
    ''' </summary>
    Public Sub setestado_comprobante_venta_a_activo()
        v_estado_comprobante_venta = "activo"
    End Sub
    Public Sub setestado_comprobante_venta_a_anulado()
        v_estado_comprobante_venta = "anulado"
    End Sub
    Public Sub setfk_id_producto_deposito(ByVal fk_id_producto_deposito As String)
        v_fk_id_producto_deposito = fk_id_producto_deposito
    End Sub
    Public Sub setnro_remito_comprobante_venta(ByVal nro_remito_comprobante_venta As String)
        v_nro_remito_comprobante_venta = nro_remito_comprobante_venta
    End Sub
    Public Sub setobs_comprobante_venta(ByVal obs_comprobante_venta As String)
        v_obs_comprobante_venta = obs_comprobante_venta
    End Sub
    Public Sub setnota_comprobante_venta(ByVal nota_comprobante_venta As String)
        v_nota_comprobante_venta = nota_comprobante_venta
    End Sub
    Public Sub setporc_desc_comprobante_venta(ByVal porc_desc_comprobante_venta As String)
        v_porc_desc_comprobante_venta = porc_desc_comprobante_venta
    End Sub
    ''' <summary>
    ''' The three pago setters are the only way to assign the payment state. No setter takes free
    ''' text for it.
    ''' </summary>
    Public Sub setpago_comprobante_venta_a_pago()
        v_pago_comprobante_venta = "pago"
    End Sub
    Public Sub setpago_comprobante_venta_a_impago()
        v_pago_comprobante_venta = "impago"
    End Sub
    Public Sub setpago_comprobante_venta_a_parcial()
        v_pago_comprobante_venta = "parcial"
    End Sub
    ''' <summary>
    ''' Parses the input with CDate using the current culture and rewrites it with a 24-hour time.
    ''' Text CDate cannot read throws here, not at save time, and a date given without a time gets
    ''' 00:00:00.
    ''' </summary>
    Public Sub setfec_comprobante_venta(ByVal fec_comprobante_venta As String)
        v_fec_comprobante_venta = Format(CDate(fec_comprobante_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfec_contab_comprobante_venta(ByVal fec_contab_comprobante_venta As String)
        v_fec_contab_comprobante_venta = Format(CDate(fec_contab_comprobante_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub
    Public Sub setfec_venc_comprobante_venta(ByVal fec_venc_comprobante_venta As String)
        v_fec_venc_comprobante_venta = Format(CDate(fec_venc_comprobante_venta), "yyyy-MM-dd HH:mm:ss")
    End Sub
    ''' <summary>
    ''' The tipo id controls the letra and flags that the checks and loaders join to through
    ''' Tipos_Comprobantes_Ventas. Only guardarComprobante_Venta and
    ''' actualizarComprobante_Venta_Completo write it.
    ''' </summary>
    Public Sub setfk_id_tipo_comprobante_venta(ByVal fk_id_tipo_comprobante_venta As String)
        v_fk_id_tipo_comprobante_venta = fk_id_tipo_comprobante_venta
    End Sub
    Public Sub setfk_id_condicion_venta(ByVal fk_id_condicion_venta As String)
        v_fk_id_condicion_venta = fk_id_condicion_venta
    End Sub
    Public Sub setfk_id_cliente(ByVal fk_id_cliente As String)
        v_fk_id_cliente = fk_id_cliente
    End Sub
    Public Sub setorden_compra_comprobante_venta(ByVal orden_compra_comprobante_venta As String)
        v_orden_compra_comprobante_venta = orden_compra_comprobante_venta
    End Sub
    Public Sub setporcentaje_comision(ByVal porcentaje_comision As String)
        v_porcentaje_comision = porcentaje_comision
    End Sub
    Public Sub setgenera_cta_cte(ByVal genera_cta_cte As String)
        v_genera_cta_cte = genera_cta_cte
    End Sub
    Public Sub setfk_id_provincia(ByVal fk_id_provincia As String)
        v_fk_id_provincia = fk_id_provincia
    End Sub
    Public Sub setfk_id_vendedor(ByVal fk_id_vendedor As String)
        v_fk_id_vendedor = fk_id_vendedor
    End Sub
    Public Sub setincluir_en_reparto(ByVal incluir_en_reparto As String)
        v_incluir_en_reparto = incluir_en_reparto
    End Sub
    ''' <summary>
    ''' The exchange rate is stored as text and written through CDbl with InvariantCulture, so it
    ''' must be readable under the current culture. nuevoComprobante_Venta sets it to 1.
    ''' </summary>
    Public Sub setimp_moneda_comprobante_venta(ByVal imp_moneda_comprobante_venta As String)
        v_imp_moneda_comprobante_venta = imp_moneda_comprobante_venta
    End Sub
    Public Sub setfk_id_moneda(ByVal fk_id_moneda As String)
        v_fk_id_moneda = fk_id_moneda
    End Sub
    ''' <summary>
    ''' Builds the SQL literal for a number in the two UPDATE methods. 'Null' in any letter case,
    ''' with or without surrounding spaces, gives Null; anything else goes through CLng. For
    ''' example, ' null ' gives Null, '0045' gives 45 and '0' gives 0, while an empty string throws.
    ''' </summary>
    Private Function valorNumericoSQL(ByVal valor As String) As String
        If valor IsNot Nothing AndAlso String.Equals(valor.Trim(), "Null", StringComparison.OrdinalIgnoreCase) Then
            Return "Null"
        End If
        Return CLng(valor).ToString()
    End Function
    ''' <summary>
    ''' Overwrites the editable columns of the row with the given id and returns the result of
    ''' actualizacion. It leaves estado, pago, fk_id_cliente, fk_id_operario,
    ''' fk_id_tipo_comprobante_venta and porc_desc_comprobante_venta unchanged. Use
    ''' actualizarComprobante_Venta_Completo when cliente, operario, tipo or descuento must change.
    ''' </summary>
    Public Function actualizarComprobante_Venta(ByVal id_comprobante_venta As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas "

        ' Both numbers go through valorNumericoSQL, so a field set to 'Null' clears the column
        ' here. Unlike the insert, zero stays 0.
        query &= "SET nro_comprobante_venta = " & valorNumericoSQL(v_nro_comprobante_venta) & ", "
        query &= "nro_suc_comprobante_venta = " & valorNumericoSQL(v_nro_suc_comprobante_venta) & ", "
        query &= "fec_comprobante_venta = '" & v_fec_comprobante_venta & "', "
        query &= "fec_venc_comprobante_venta = '" & v_fec_venc_comprobante_venta & "', "
        query &= "fec_contab_comprobante_venta = '" & v_fec_contab_comprobante_venta & "', "
        ' The ids, amounts and flags below use the same CLng, CDbl with InvariantCulture and CBool
        ' conversions as the insert, so the same fields must be non-empty before this update.
        query &= "fk_id_cliente_domicilio = " & CLng(v_fk_id_cliente_domicilio) & ", "
        query &= "fk_id_condicion_venta = " & CLng(v_fk_id_condicion_venta) & ", "
        query &= "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query &= "fk_id_provincia = " & CLng(v_fk_id_provincia) & ", "
        query &= "fk_id_vendedor = " & CLng(v_fk_id_vendedor) & ", "
        query &= "fk_id_moneda = " & CLng(v_fk_id_moneda) & ", "
        query &= "imp_moneda_comprobante_venta = " & CDbl(v_imp_moneda_comprobante_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "porcentaje_comision = " & CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "stock = " & CBool(v_stock) & ", "
        query &= "incluir_en_reparto = " & CBool(v_incluir_en_reparto) & ", "
        query &= "visado = " & CBool(v_visado) & ", "
        query &= "estadistica = " & CBool(v_estadistica) & ", "
        query &= "genera_cta_cte = " & CBool(v_genera_cta_cte) & ", "
        query &= "obs_comprobante_venta = '" & Replace(v_obs_comprobante_venta, "'", "''") & "', "
        query &= "nota_comprobante_venta = '" & Replace(v_nota_comprobante_venta, "'", "''") & "', "
        query &= "nro_remito_comprobante_venta = '" & Replace(v_nro_remito_comprobante_venta, "'", "''") & "', "
        query &= "orden_compra_comprobante_venta = '" & Replace(v_orden_compra_comprobante_venta, "'", "''") & "' "
        ' The id comes in as a Long parameter, not from v_id_comprobante_venta. The caller
        ' therefore chooses the row even if the object holds another id.
        query &= "WHERE (id_comprobante_venta = " & id_comprobante_venta & ")"

        estado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Writes a different set of columns from actualizarComprobante_Venta. It adds operario, tipo,
    ''' cliente and descuento, but leaves provincia, vendedor, moneda and its rate,
    ''' incluir_en_reparto, visado, estadistica and genera_cta_cte as they are in the row. Neither
    ''' update changes estado or pago.
    ''' </summary>
    Public Function actualizarComprobante_Venta_Completo(ByVal id_comprobante_venta As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas "
        query &= "SET nro_comprobante_venta = " & valorNumericoSQL(v_nro_comprobante_venta) & ", "
        query &= "nro_suc_comprobante_venta = " & valorNumericoSQL(v_nro_suc_comprobante_venta) & ", "
        query &= "fec_comprobante_venta = '" & v_fec_comprobante_venta & "', "
        query &= "fec_venc_comprobante_venta = '" & v_fec_venc_comprobante_venta & "', "
        query &= "fec_contab_comprobante_venta = '" & v_fec_contab_comprobante_venta & "', "
        query &= "stock = " & CBool(v_stock) & ", "
        query &= "fk_id_producto_deposito = " & CLng(v_fk_id_producto_deposito) & ", "
        query &= "fk_id_operario = " & CLng(v_fk_id_operario) & ", "
        query &= "fk_id_tipo_comprobante_venta = " & CLng(v_fk_id_tipo_comprobante_venta) & ", "
        query &= "fk_id_condicion_venta = " & CLng(v_fk_id_condicion_venta) & ", "
        query &= "fk_id_cliente = " & CLng(v_fk_id_cliente) & ", "
        query &= "fk_id_cliente_domicilio = " & CLng(v_fk_id_cliente_domicilio) & ", "
        query &= "porcentaje_comision = " & CDbl(v_porcentaje_comision).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "porc_desc_comprobante_venta = " & CDbl(v_porc_desc_comprobante_venta).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query &= "nota_comprobante_venta = '" & Replace(v_nota_comprobante_venta, "'", "''") & "', "
        query &= "obs_comprobante_venta = '" & Replace(v_obs_comprobante_venta, "'", "''") & "', "
        query &= "nro_remito_comprobante_venta = '" & Replace(v_nro_remito_comprobante_venta, "'", "''") & "', "
        query &= "orden_compra_comprobante_venta = '" & Replace(v_orden_compra_comprobante_venta, "'", "''") & "' "
        query &= "WHERE (id_comprobante_venta = " & id_comprobante_venta & ")"

        estado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return estado

    End Function

    ''' <summary>
    ''' Changes only the remito text of one row, doubling apostrophes like the other text columns.
    ''' The held v_nro_remito_comprobante_venta field is not updated, so it can differ from the row
    ''' afterwards.
    ''' </summary>
    Public Function actualizarNroRemito(ByVal idComprobanteVenta As Long, ByVal strRemito As String) As Boolean
        Dim estado As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE comprobantes_ventas "
        query &= "SET nro_remito_comprobante_venta = '" & Replace(strRemito, "'", "''") & "' "
        query &= "WHERE (id_comprobante_venta = " & idComprobanteVenta & ")"
        estado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function

    ''' <summary>
    ''' Sets the row's state to anulado without checking its current state.
    ''' esPosible_Anular_Comprobante_Venta reports beforehand whether the row is still activo. The
    ''' held estado field is left unchanged.
    ''' </summary>
    Public Function anularComprobante_Venta(ByVal idComprobanteVenta As Long) As Boolean
        Dim estado As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Comprobantes_Ventas "
        query &= "SET estado_comprobante_venta = 'anulado' "
        query &= "WHERE (id_comprobante_venta = " & idComprobanteVenta & ")"
        estado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function
    ''' <summary>
    ''' Works like anularComprobante_Venta but sets activo. It is a Sub and discards the result of
    ''' actualizacion, so the caller cannot tell whether any row matched.
    ''' </summary>
    Public Sub activarComprobante_Venta(ByVal idComprobanteVenta As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas "
        query &= "SET estado_comprobante_venta = 'activo' "
        query &= "WHERE (id_comprobante_venta = " & idComprobanteVenta & ")"

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

    End Sub

    ''' <summary>
    ''' True when any document refers to the given condición de venta. It selects whole rows only to
    ''' test whether the result is empty; existeCliente, existeOperario and existeDeposito use the
    ''' same pattern for their own columns.
    ''' </summary>
    Public Function existeCondicionVenta_en_Comprobantes_Ventas(ByVal idCV As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (fk_id_condicion_venta = " & idCV & ") "

        conPostgreSQL.consultas(query)

        ' estaVacio is tested before closing, so it inspects the result of the consultas call just
        ' made on this same connection object.
        If conPostgreSQL.estaVacio() Then
            estado = False
        Else
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' True when any document belongs to the given client, whatever its state, so annulled
    ''' documents count as well.
    ''' </summary>
    Public Function existeCliente_en_Comprobantes_Ventas(ByVal idCliente As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (fk_id_cliente = " & idCliente & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            estado = False
        Else
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Loads one document and its joined descriptions into the fields. The joins are written as
    ''' conditions in the WHERE clause, so they behave as inner joins: if the document's operario,
    ''' depósito, tipo, cliente or condición row has no match, nothing comes back. Fields this query
    ''' does not select, such as the electronic ones and the moneda descriptions, keep whatever they
    ''' held before.
    ''' </summary>
    Public Sub getComprobante_Venta(ByVal id_comprobante_venta As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_contab_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "cv.nro_comprobante_venta, "
        query &= "cv.nro_suc_comprobante_venta, "
        query &= "cv.estado_comprobante_venta, "
        query &= "cv.pago_comprobante_venta, "
        query &= "cv.nro_remito_comprobante_venta, "
        query &= "cv.porcentaje_comision, "
        query &= "cv.fk_id_provincia, "
        query &= "cv.orden_compra_comprobante_venta, "
        query &= "cv.obs_comprobante_venta, "
        query &= "cv.nota_comprobante_venta, "
        query &= "cv.porc_desc_comprobante_venta, "
        query &= "cv.fk_id_cliente, "
        query &= "c.raz_soc_cliente, "
        query &= "cv.fk_id_producto_deposito, "
        query &= "pd.des_producto_deposito, "
        query &= "cv.fk_id_vendedor, "
        query &= "cv.fk_id_cliente_domicilio, "
        query &= "cv.visado, "
        query &= "cv.estadistica, "
        query &= "cv.imp_moneda_comprobante_venta, "
        query &= "cv.fk_id_moneda, "
        query &= "cv.fk_id_tipo_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta, "
        query &= "tcv.en_cuenta_corriente_suma, "
        query &= "tcv.letra, "
        query &= "tcv.es_nc, "
        query &= "tcv.es_fce, "
        query &= "tcv.es_nd, "
        query &= "tcv.es_ctacte, "
        query &= "tcv.es_recibo, "
        query &= "cv.genera_cta_cte, "
        query &= "tcv.nro_comprobante_citiventas, "
        query &= "cv.fk_id_condicion_venta, "
        query &= "cv.fk_id_operario, "
        query &= "cv.stock, "
        query &= "cv.incluir_en_reparto, "
        query &= "o.des_operario, "
        ' The vendedor name is the name of the client's operario (c.fk_id_operario), not of the
        ' document's fk_id_vendedor. The inner alias o shadows the outer Operarios o. If the
        ' subquery finds nothing the column is NULL, and the document row is still returned.
        query &= "(SELECT o.des_operario FROM Operarios AS o WHERE c.fk_id_operario = o.id_operario) AS ""des_vendedor"", "
        query &= "cov.des_condicion_venta "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Productos_Depositos AS pd, "
        query &= "Operarios AS o, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_operario = o.id_operario "
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.id_comprobante_venta = " & id_comprobante_venta & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        ' The fields are read after closeConection, by column name through getCampo, so each name
        ' here must match a column or alias in the SELECT list above. Renaming a column in the
        ' query means renaming it here too.
        v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
        v_fec_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_venta"))
        v_fec_contab_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_contab_comprobante_venta"))
        v_fec_venc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_venc_comprobante_venta"))
        v_nro_suc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_comprobante_venta"))
        v_nro_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_venta"))
        v_estado_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_comprobante_venta"))
        v_nro_remito_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_remito_comprobante_venta"))
        v_orden_compra_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("orden_compra_comprobante_venta"))
        v_porc_desc_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_comprobante_venta"))
        v_obs_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_comprobante_venta"))
        v_nota_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_comprobante_venta"))
        v_pago_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("pago_comprobante_venta"))
        v_fk_id_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
        v_fk_id_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_venta"))
        v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
        v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
        v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
        v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))
        v_es_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_recibo"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_des_vendedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_vendedor"))
        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        ' The citiventas code comes from the tipo, not the document, so every document of the same
        ' tipo gets the same value.
        v_nro_comprobante_citiventas = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_comprobante_citiventas"))
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_genera_cta_cte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_cta_cte"))
        v_incluir_en_reparto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_en_reparto"))
        v_visado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("visado"))
        v_estadistica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estadistica"))
        v_fk_id_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente_domicilio"))
        v_porcentaje_comision = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje_comision"))
        v_fk_id_provincia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
        v_fk_id_vendedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_vendedor"))
        v_es_FCE = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_fce"))
        v_es_ND = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_nd"))
        v_fk_id_moneda = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_moneda"))
        ' The stored exchange rate is read back here. v_imp_moneda, v_des_moneda and v_cod_moneda
        ' are not set by this loader and keep their earlier values.
        v_imp_moneda_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_moneda_comprobante_venta"))


    End Sub
    ''' <summary>
    ''' Loads the same columns as getComprobante_Venta plus the matching
    ''' Comprobantes_Ventas_Electronicos row and its concepto incluido, the client's tipo de
    ''' documento code and the IVA type's requiere_cuit flag. These extra tables are inner joins as
    ''' well, so a document with no electronic row, or whose client has no matching tipo de
    ''' documento or tipo IVA, loads no row. The stored exchange rate is not read here.
    ''' </summary>
    Public Sub getComprobante_Venta_Electronico(ByVal id_comprobante_venta As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_contab_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "cv.nro_comprobante_venta, "
        query &= "cv.nro_suc_comprobante_venta, "
        query &= "cv.estado_comprobante_venta, "
        query &= "cv.pago_comprobante_venta, "
        query &= "cv.nro_remito_comprobante_venta, "
        query &= "cv.porcentaje_comision, "
        query &= "cv.fk_id_provincia, "
        query &= "cv.orden_compra_comprobante_venta, "
        query &= "cv.obs_comprobante_venta, "
        query &= "cv.nota_comprobante_venta, "
        query &= "cv.porc_desc_comprobante_venta, "
        query &= "cv.fk_id_cliente, "
        query &= "c.raz_soc_cliente, "
        query &= "c.doc_cliente, "
        query &= "cv.fk_id_producto_deposito, "
        query &= "pd.des_producto_deposito, "
        query &= "cv.fk_id_vendedor, "
        query &= "cv.fk_id_cliente_domicilio, "
        query &= "cv.visado, "
        query &= "cv.estadistica, "
        query &= "cv.fk_id_tipo_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta, "
        query &= "tcv.en_cuenta_corriente_suma, "
        query &= "tcv.letra, "
        query &= "tcv.es_nc, "
        query &= "tcv.es_fce, "
        query &= "tcv.es_nd, "
        query &= "tcv.es_ctacte, "
        query &= "tcv.es_recibo, "
        query &= "cv.genera_cta_cte, "
        query &= "tcv.nro_comprobante_citiventas, "
        query &= "cv.fk_id_condicion_venta, "
        query &= "cv.fk_id_operario, "
        query &= "cv.stock, "
        query &= "cv.incluir_en_reparto, "
        query &= "o.des_operario, "
        query &= "(SELECT o.des_operario FROM Operarios AS o WHERE c.fk_id_operario = o.id_operario) AS ""des_vendedor"", "
        query &= "cov.des_condicion_venta, "
        query &= "cov.ctacte, "
        query &= "ti.requiere_cuit, "
        query &= "cve.fec_servicio_desde, "
        query &= "cve.fec_servicio_hasta, "
        query &= "cve.fec_pago, "
        query &= "cve.cae, "
        query &= "cve.es_comprobante_rechazado, "
        query &= "cve.fk_id_concepto_incluido, "
        query &= "cve.tipo_fce, "
        query &= "ci.des_concepto_incluido, "
        query &= "ci.cod_concepto_incluido, "
        query &= "td.cod_tipo_documento "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Comprobantes_Ventas_Electronicos AS cve, "
        query &= "Conceptos_Incluidos AS ci, "
        query &= "Productos_Depositos AS pd, "
        query &= "Operarios AS o, "
        query &= "tipos_documentos AS td, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "tipos_iva AS ti "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.id_comprobante_venta = cve.fk_id_comprobante_venta "
        query &= "AND cve.fk_id_concepto_incluido = ci.id_concepto_incluido "
        ' The documento code and the IVA flag are taken from the client, not from the document, so
        ' they reflect the client's current data.
        query &= "AND c.fk_id_tipo_documento = td.id_tipo_documento "
        query &= "AND cv.fk_id_operario = o.id_operario "
        query &= "AND cv.fk_id_producto_deposito = pd.id_producto_deposito "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND cv.id_comprobante_venta = " & id_comprobante_venta & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
        v_fec_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_venta"))
        v_fec_contab_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_contab_comprobante_venta"))
        v_fec_venc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_venc_comprobante_venta"))
        v_nro_suc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_comprobante_venta"))
        v_nro_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_venta"))
        v_estado_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_comprobante_venta"))
        v_nro_remito_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_remito_comprobante_venta"))
        v_orden_compra_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("orden_compra_comprobante_venta"))
        v_porc_desc_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_comprobante_venta"))
        v_obs_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_comprobante_venta"))
        v_nota_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_comprobante_venta"))
        v_pago_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("pago_comprobante_venta"))
        v_fk_id_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_raz_soc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_cliente"))
        v_fk_id_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_venta"))
        v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
        v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
        v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
        v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))
        v_es_recibo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_recibo"))
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_ctacte"))
        v_fk_id_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_operario"))
        v_des_operario = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_operario"))
        v_des_vendedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_vendedor"))
        v_fk_id_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_producto_deposito"))
        v_des_producto_deposito = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_producto_deposito"))
        v_nro_comprobante_citiventas = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nro_comprobante_citiventas"))
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_genera_cta_cte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_cta_cte"))
        v_incluir_en_reparto = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_en_reparto"))
        v_visado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("visado"))
        v_estadistica = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estadistica"))
        v_fk_id_cliente_domicilio = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente_domicilio"))
        v_porcentaje_comision = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje_comision"))
        v_fk_id_provincia = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_provincia"))
        v_fk_id_vendedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_vendedor"))
        v_es_FCE = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_fce"))
        v_es_ND = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_nd"))
        ' From here on the fields exist only for electronic documents. Each value comes from the
        ' cve, ci, td or ti aliases joined above.
        v_tipo_fce = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tipo_fce"))
        v_requiere_cuit = util.obtenerValorNoNulo(conPostgreSQL.getCampo("requiere_cuit"))
        v_fec_servicio_desde = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_servicio_desde"))
        v_fec_servicio_hasta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_servicio_hasta"))
        ' fec_pago goes through obtenerFechaNoNulo and cae through obtenerNumeroNoNulo. Each is
        ' trimmed first, and the Trim call is made on the value returned by getCampo.
        v_fec_pago = util.obtenerFechaNoNulo(conPostgreSQL.getCampo("fec_pago").Trim())
        v_cae = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("cae").Trim())
        v_es_comprobante_rechazado = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_comprobante_rechazado"))
        v_fk_id_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_concepto_incluido"))
        v_doc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("doc_cliente"))
        v_des_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_concepto_incluido"))
        v_cod_concepto_incluido = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_concepto_incluido"))
        v_cod_tipo_documento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_tipo_documento"))

        ' The currency is fixed here to id 1, rate 1 and description PESOS with code PES, whatever
        ' fk_id_moneda the row holds. After this load, getfk_id_moneda and the three moneda
        ' getters return these constants.
        v_fk_id_moneda = "1"
        v_imp_moneda = "1"
        v_des_moneda = "PESOS"
        v_cod_moneda = "PES"
    End Sub
    ''' <summary>
    ''' A lighter load for a related document. It has no operario, depósito or electronic joins, so
    ''' documents missing those rows still load, but it still needs the client's tipo de documento
    ''' and tipo IVA rows. Compared with the other loaders, several fields change meaning here.
    ''' </summary>
    Public Sub getComprobante_Venta_Relacionado(ByVal id_comprobante_venta As Long)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta, "
        query &= "cv.fec_comprobante_venta, "
        query &= "cv.fec_venc_comprobante_venta, "
        query &= "cv.nro_comprobante_venta, "
        query &= "cv.nro_suc_comprobante_venta, "
        query &= "cv.estado_comprobante_venta, "
        query &= "cv.nro_remito_comprobante_venta, "
        query &= "cv.obs_comprobante_venta, "
        query &= "cv.nota_comprobante_venta, "
        query &= "cv.porc_desc_comprobante_venta, "
        query &= "cv.fk_id_cliente, "
        query &= "c.raz_soc_cliente, "
        query &= "c.doc_cliente, "
        ' The address joins street, number, floor and apartment with single spaces through ||. In
        ' PostgreSQL, if any of the parts is NULL, the whole concatenation is NULL.
        query &= "c.calle_cliente "
        query &= "|| ' ' || "
        query &= "c.nro_casa_cliente "
        query &= "|| ' ' || "
        query &= "c.piso_cliente "
        query &= "|| ' ' || "
        query &= "c.dpto_cliente AS ""domicilio_cliente"", "
        query &= "c.barrio_cliente, "
        query &= "c.cp_cliente, "
        query &= "c.loc_cliente, "
        query &= "c.tel_cliente, "
        query &= "cv.fk_id_tipo_comprobante_venta, "
        query &= "tcv.des_tipo_comprobante_venta, "
        query &= "tcv.stock, "
        query &= "tcv.en_cuenta_corriente_suma, "
        query &= "tcv.nro_comprobante_citiventas, "
        query &= "tcv.letra, "
        query &= "tcv.es_nc, "
        query &= "tcv.es_fce, "
        query &= "tcv.es_nd, "
        query &= "cv.fk_id_condicion_venta, "
        query &= "cov.des_condicion_venta, "
        query &= "cov.ctacte, "
        query &= "ti.requiere_cuit, "
        query &= "td.cod_tipo_documento "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c, "
        query &= "tipos_documentos AS td, "
        query &= "Condiciones_Venta AS cov, "
        query &= "tipos_iva AS ti "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND c.fk_id_tipo_documento = td.id_tipo_documento "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND cv.id_comprobante_venta = " & id_comprobante_venta & " "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
        v_fec_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_comprobante_venta"))
        v_fec_venc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_venc_comprobante_venta"))
        v_nro_suc_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_suc_comprobante_venta"))
        v_nro_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_venta"))
        v_estado_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("estado_comprobante_venta"))
        v_nro_remito_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_remito_comprobante_venta"))
        v_porc_desc_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_comprobante_venta"))
        v_obs_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_comprobante_venta"))
        v_nota_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nota_comprobante_venta"))
        v_fk_id_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_des_tipo_comprobante_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_comprobante_venta"))
        v_fk_id_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cliente"))
        v_fk_id_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_venta"))
        v_des_condicion_venta = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_venta"))
        ' Here v_es_ctacte comes from the condición de venta's ctacte column, while the other two
        ' loaders take it from the tipo's es_ctacte. What getes_ctacte returns therefore depends
        ' on which loader ran last.
        v_es_ctacte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ctacte"))
        ' v_stock here is the tipo's stock flag, not the document's own stock column that the
        ' other loaders and the writes use. A save after this load writes the tipo's flag into the
        ' document.
        v_stock = util.obtenerValorNoNulo(conPostgreSQL.getCampo("stock"))
        v_en_cuenta_corriente_suma = util.obtenerValorNoNulo(conPostgreSQL.getCampo("en_cuenta_corriente_suma"))
        v_letra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("letra"))
        v_es_NC = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_nc"))
        v_requiere_cuit = util.obtenerValorNoNulo(conPostgreSQL.getCampo("requiere_cuit"))
        v_doc_cliente = util.obtenerValorNoNulo(conPostgreSQL.getCampo("doc_cliente"))
        ' Here the citiventas code goes through obtenerValorNoNulo, while the other two loaders
        ' use obtenerNumeroNoNulo for it.
        v_nro_comprobante_citiventas = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_comprobante_citiventas"))
        v_cod_tipo_documento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cod_tipo_documento"))

        ' The same fixed currency as the electronic loader: id 1, rate 1, PESOS, PES.
        v_fk_id_moneda = "1"
        v_imp_moneda = "1"
        v_des_moneda = "PESOS"
        v_cod_moneda = "PES"

        v_es_FCE = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_fce"))
        v_es_ND = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("es_nd"))
    End Sub
    ''' <summary>
    ''' True when the document exists and its tipo has es_nc true. An unknown id and a tipo that is
    ''' not NC both give False. The empty-result test runs after closeConection, on the result that
    ''' consultas already fetched.
    ''' </summary>
    Public Function esNC(ByVal id_comprobante_venta As Long) As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select cv.id_comprobante_venta "
        query &= "FROM Comprobantes_Ventas As cv, "
        query &= "Tipos_Comprobantes_Ventas As tcv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "And cv.id_comprobante_venta = " & id_comprobante_venta & " "
        query &= "And tcv.es_nc = 'true' "

        conPostgreSQL.consultas(query)

        conPostgreSQL.closeConection()

        If conPostgreSQL.estaVacio Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Getters return the held text as it is. The ones declared As Long convert with CLng and throw
    ''' while their field is empty, as it is after nuevoComprobante_Venta until the matching setter
    ''' or a loader fills it.
    ''' </summary>
    Public Function getcae() As String
        Return v_cae
    End Function
    Public Function getes_ND() As String
        Return v_es_ND
    End Function
    Public Function getes_fce() As String
        Return v_es_FCE
    End Function
    Public Function getfec_pago() As String
        Return v_fec_pago
    End Function
    Public Function getcod_moneda() As String
        Return v_cod_moneda
    End Function
    Public Function getimp_moneda() As String
        Return v_imp_moneda
    End Function
    Public Function getdes_moneda() As String
        Return v_des_moneda
    End Function
    Public Function getfec_servicio_desde() As String
        Return v_fec_servicio_desde
    End Function
    Public Function getfec_servicio_hasta() As String
        Return v_fec_servicio_hasta
    End Function
    Public Function getcod_concepto_incluido() As String
        Return v_cod_concepto_incluido
    End Function
    Public Function getdes_concepto_incluido() As String
        Return v_des_concepto_incluido
    End Function
    Public Function getfk_id_moneda() As String
        Return v_fk_id_moneda
    End Function
    Public Function getimp_moneda_comprobante_venta() As String
        Return v_imp_moneda_comprobante_venta
    End Function
    Public Function getfk_id_concepto_incluido() As String
        Return v_fk_id_concepto_incluido
    End Function
    Public Function getcod_tipo_documento() As String
        Return v_cod_tipo_documento
    End Function
    Public Function getes_comprobante_rechazado() As String
        Return v_es_comprobante_rechazado
    End Function
    Public Function gettipo_fce() As String
        Return v_tipo_fce
    End Function
    Public Function getrequiere_cuit() As String
        Return v_requiere_cuit
    End Function
    Public Function getestadistica() As String
        Return v_estadistica
    End Function
    Public Function getvisado() As String
        Return v_visado
    End Function
    Public Function getfk_id_provincia() As String
        Return v_fk_id_provincia
    End Function
    ''' <summary>
    ''' The id is assigned only by a loader or by a check that found a row, such as
    ''' existeComprobante_Venta. guardarComprobante_Venta does not set it, and after
    ''' nuevoComprobante_Venta it is empty, so this getter throws.
    ''' </summary>
    Public Function getid_comprobante_venta() As Long
        Return CLng(v_id_comprobante_venta)
    End Function
    Public Function getnro_comprobante_venta() As String
        Return v_nro_comprobante_venta
    End Function
    ''' <summary>
    ''' Converts the sucursal with CLng, so a loaded value must be numeric text, and an empty one,
    ''' as after nuevoComprobante_Venta, throws.
    ''' </summary>
    Public Function getnro_suc_comprobante_venta() As Long
        Return CLng(v_nro_suc_comprobante_venta)
    End Function
    Public Function getfec_comprobante_venta() As String
        Return v_fec_comprobante_venta
    End Function
    ''' <summary>
    ''' Converts with CLng like the other Long getters. The empty value left by
    ''' nuevoComprobante_Venta throws here.
    ''' </summary>
    Public Function getfk_id_cliente_domicilio() As Long
        Return CLng(v_fk_id_cliente_domicilio)
    End Function
    Public Function getfec_contab_comprobante_venta() As String
        Return v_fec_contab_comprobante_venta

    End Function
    Public Function getfec_venc_comprobante_venta() As String
        Return v_fec_venc_comprobante_venta
    End Function
    Public Function getestado_comprobante_venta() As String
        Return v_estado_comprobante_venta
    End Function
    Public Function getpago_comprobante_venta() As String
        Return v_pago_comprobante_venta
    End Function
    Public Function getnro_remito_comprobante_venta() As String
        Return v_nro_remito_comprobante_venta
    End Function
    Public Function getobs_comprobante_venta() As String
        Return v_obs_comprobante_venta
    End Function
    Public Function getnota_comprobante_venta() As String
        Return v_nota_comprobante_venta
    End Function
    ''' <summary>
    ''' Converts with CLng. The empty tipo left by nuevoComprobante_Venta throws until the tipo is
    ''' set or loaded.
    ''' </summary>
    Public Function getfk_id_tipo_comprobante_venta() As Long
        Return CLng(v_fk_id_tipo_comprobante_venta)
    End Function
    Public Function getdes_tipo_comprobante_venta() As String
        Return v_des_tipo_comprobante_venta
    End Function
    Public Function getnro_comprobante_citiventas() As String
        Return v_nro_comprobante_citiventas
    End Function
    Public Function getporcentaje_comision() As String
        Return v_porcentaje_comision
    End Function
    ''' <summary>
    ''' Converts with CLng; the field must hold a numeric id.
    ''' </summary>
    Public Function getfk_id_cliente() As Long
        Return CLng(v_fk_id_cliente)
    End Function
    Public Function getraz_soc_cliente() As String
        Return v_raz_soc_cliente
    End Function
    Public Function getdes_vendedor() As String
        Return v_des_vendedor
    End Function
    ''' <summary>
    ''' Converts with CLng; the field must hold a numeric id.
    ''' </summary>
    Public Function getfk_id_condicion_venta() As Long
        Return CLng(v_fk_id_condicion_venta)
    End Function
    Public Function getdes_condicion_venta() As String
        Return v_des_condicion_venta
    End Function
    Public Function getes_NC() As String
        Return v_es_NC
    End Function
    Public Function getes_recibo() As String
        Return v_es_recibo
    End Function
    Public Function getes_ctacte() As String
        Return v_es_ctacte
    End Function
    Public Function getletra() As String
        Return v_letra
    End Function
    Public Function getporc_desc_comprobante_venta() As String
        Return v_porc_desc_comprobante_venta
    End Function
    Public Function getdes_operario() As String
        Return v_des_operario
    End Function
    Public Function getorden_compra_comprobante_venta() As String
        Return v_orden_compra_comprobante_venta
    End Function
    Public Function getdes_producto_deposito() As String
        Return v_des_producto_deposito
    End Function
    Public Function getfk_id_producto_deposito() As String
        Return v_fk_id_producto_deposito
    End Function
    Public Function getfk_id_vendedor() As String
        Return v_fk_id_vendedor
    End Function
    Public Function getstock() As String
        Return v_stock
    End Function
    Public Function getgenera_cta_cte() As String
        Return v_genera_cta_cte
    End Function
    ''' <summary>
    ''' Trims the document number on the way out. Only the electronic and related loaders assign
    ''' v_doc_cliente, and until one of them runs it is Nothing and the Trim call throws.
    ''' </summary>
    Public Function getdoc_cliente() As String
        Return v_doc_cliente.Trim
    End Function
    Public Function getincluir_en_reparto() As String
        Return v_incluir_en_reparto
    End Function
    ''' <summary>
    ''' Duplicate check for a new document: true when a row has the same number, sucursal, letra and
    ''' tipo, in any state. On a match it leaves the 'already loaded' message and the id from the
    ''' result; on no match both keep their earlier values. For example, nro 12, suc 3, letra A and
    ''' tipo 5 find any stored A-letter document of tipo 5 numbered 12 at sucursal 3.
    ''' </summary>
    Public Function existeComprobante_Venta(ByVal nro_suc As Long, _
                                            ByVal nro As Long, _
                                            ByVal letra As String, _
                                            ByVal IDTipo As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cv.id_comprobante_venta "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND (cv.nro_comprobante_venta = " & nro & ") "
        query &= "AND (cv.nro_suc_comprobante_venta = " & nro_suc & ") "
        ' The letra is a quoted literal with apostrophes doubled, compared exactly as PostgreSQL
        ' compares text, so 'a' does not match 'A'.
        query &= "AND (tcv.letra = '" & Replace(letra, "'", "''") & "') "
        query &= "AND cv.fk_id_tipo_comprobante_venta = " & IDTipo & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            estado = False
        Else
            MensajedeError = "El comprobante con este número ya ha sido cargado !"
            v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Variant for a different source of documents. It matches client, number and letra and ignores
    ''' sucursal and tipo, so the same number at another sucursal still counts as a duplicate. It
    ''' sets the message and id in the same way.
    ''' </summary>
    Public Function existeComprobante_Venta_PDA(ByVal nro As Long, _
                                            ByVal letra As String, _
                                            ByVal IDCliente As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cv.id_comprobante_venta "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND (cv.fk_id_cliente = " & IDCliente & ") "
        query &= "AND (cv.nro_comprobante_venta = " & nro & ") "
        query &= "AND (tcv.letra = '" & Replace(letra, "'", "''") & "') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            estado = False
        Else
            MensajedeError = "El comprobante con este número ya ha sido cargado !"
            v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' True when the row exists and visado is true. An unknown id gives False, the same as an
    ''' unvisado row.
    ''' </summary>
    Public Function esComprobanteVentaVisado(ByVal IDCV As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (id_comprobante_venta = " & IDCV & ") "
        query &= "AND visado = True "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            estado = False
        Else
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' The UPDATE has no WHERE clause, so every row of Comprobantes_Ventas gets the given visado
    ''' value. The Boolean concatenates as True or False, and the result of actualizacion is
    ''' discarded.
    ''' </summary>
    Public Sub actualizarVisadoDeComprobantes_Ventas(ByVal visado As Boolean)

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas "
        query &= "SET visado = " & visado & "  "

        conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()


    End Sub
    ''' <summary>
    ''' Clears visado on one row and returns the result of actualizacion. Its pair below sets it,
    ''' and esComprobanteVentaVisado reads it back.
    ''' </summary>
    Public Function actualizarComprobante_Venta_VisadoFALSE(ByVal idComprobante_Venta As Long) As Boolean
        Dim estado As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Comprobantes_Ventas "
        query &= "SET visado = False "
        query &= "WHERE (id_comprobante_venta = " & idComprobante_Venta & ")"
        estado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function
    ''' <summary>
    ''' Sets visado on one row; this is the per-row counterpart of the all-rows update above.
    ''' </summary>
    Public Function actualizarComprobante_Venta_VisadoTRUE(ByVal idComprobante_Venta As Long) As Boolean
        Dim estado As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        query = "UPDATE Comprobantes_Ventas "
        query &= "SET visado = True "
        query &= "WHERE (id_comprobante_venta = " & idComprobante_Venta & ")"
        estado = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
        Return estado
    End Function
    ''' <summary>
    ''' Looks for an active fiscal document at the given sucursal that still has no number, which is
    ''' how guardarComprobante_Venta stores number 0. The document must also have at least one item
    ''' row plus matching cliente and condición rows. A document with several items appears once per
    ''' item, which does not matter because only emptiness and the id are used. When one is found,
    ''' its id goes into v_id_comprobante_venta.
    ''' </summary>
    Public Function existeComprobanteNoImpreso(ByVal nroSucFiscal As Integer) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT "
        query &= "cv.id_comprobante_venta "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv, "
        query &= "Clientes AS c,"
        query &= "Condiciones_Venta AS cov, "
        query &= "Items_Comprobantes_Ventas AS icv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND cv.fk_id_cliente = c.id_cliente "
        query &= "AND icv.fk_id_comprobante_venta = cv.id_comprobante_venta "
        query &= "AND cv.fk_id_condicion_venta = cov.id_condicion_venta "
        query &= "AND cv.estado_comprobante_venta = 'activo' "
        query &= "AND tcv.es_fiscal = True "
        query &= "AND cv.nro_comprobante_venta IS NULL "
        query &= "AND cv.nro_suc_comprobante_venta = " & nroSucFiscal & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            estado = False
        Else
            v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado
    End Function
    ''' <summary>
    ''' Duplicate check for an edit. It works like existeComprobante_Venta but excludes the document
    ''' being edited, so saving it without changing its number does not count as a duplicate. An
    ''' empty letra drops the letra filter, and the default tipo 0 drops the tipo filter. For
    ''' example, editing id 40 with number 12, suc 3 and letra A returns true only if another id has
    ''' those values.
    ''' </summary>
    Public Function existeComprobante_Venta_Actualizar(ByVal nro_suc As Long, _
                                            ByVal nro As Long, _
                                            ByVal letra As String, _
                                            ByVal idComprobanteVenta As Long, _
                                            Optional ByVal idTipoComprobanteVenta As Long = 0) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT cv.id_comprobante_venta "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE (cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta) "
        query &= "AND (cv.nro_comprobante_venta = " & nro & ") "
        query &= "AND (cv.nro_suc_comprobante_venta = " & nro_suc & ") "

        If letra <> "" Then
            query &= "AND (tcv.letra = '" & Replace(letra, "'", "''") & "') "
        End If

        query &= "AND (cv.id_comprobante_venta <> " & idComprobanteVenta & ") "

        If idTipoComprobanteVenta <> 0 Then
            query &= "AND (cv.fk_id_tipo_comprobante_venta = " & idTipoComprobanteVenta & ") "
        End If


        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            estado = False
        Else
            MensajedeError = "El comprobante con este número ya ha sido cargado !"
            v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' True only when the row exists in state activo. An annulled row and an unknown id both give
    ''' False and leave the same 'already annulled' message.
    ''' </summary>
    Public Function esPosible_Anular_Comprobante_Venta(ByVal idComprobanteVenta As Long) As Boolean
        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (id_comprobante_venta = " & idComprobanteVenta & ") "
        query &= "AND (estado_comprobante_venta = 'activo') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            resultado = False
            MensajedeError = "El comprobante con este número ya ha sido anulado.!"
        Else
            resultado = True
        End If

        conPostgreSQL.closeConection()

        Return resultado

    End Function
    ''' <summary>
    ''' True when the row exists in state anulado. An active row and an unknown id both give False.
    ''' </summary>
    Public Function esComprobante_Venta_Anulado(ByVal idComprobanteVenta As Long) As Boolean
        Dim resultado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (id_comprobante_venta = " & idComprobanteVenta & ") "
        query &= "AND (estado_comprobante_venta = 'anulado') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            resultado = False
            MensajedeError = "El comprobante con este número ya ha sido anulado.!"
        Else
            resultado = True
        End If

        conPostgreSQL.closeConection()

        Return resultado

    End Function
    ''' <summary>
    ''' True when the document has an electronic row and either its number or its CAE is still NULL.
    ''' A document with no electronic row gives False. ISNULL is PostgreSQL's postfix form of IS
    ''' NULL.
    ''' </summary>
    Public Function esComprobanteElectronicoSinValidar(ByVal idCV As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Comprobantes_Ventas_Electronicos AS cve "
        query &= "WHERE cv.id_comprobante_venta = cve.fk_id_comprobante_venta "
        query &= "AND cv.id_comprobante_venta = " & idCV & " "
        query &= "AND (cv.nro_comprobante_venta ISNULL "
        query &= "OR cve.cae ISNULL) "
        conPostgreSQL.consultas(query)
        If conPostgreSQL.estaVacio() Then
            estado = False
        Else
            estado = True
        End If
        conPostgreSQL.closeConection()
        Return estado
    End Function
    ''' <summary>
    ''' Finds an active document by number, sucursal, tipo and client. On a match it copies the id
    ''' and the discount percentage into the fields. Otherwise it builds a message over several
    ''' lines, separated by vbLf, that lists the likely causes. Annulled documents never match.
    ''' </summary>
    Public Function existeComprobante_Venta_x_Cliente(ByVal nro_suc As Long, _
                                              ByVal nro As Long, _
                                              ByVal id_tipo_comprobante_venta As Long, _
                                              ByVal id_cliente As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "Select id_comprobante_venta, "
        query &= "porc_desc_comprobante_venta "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (nro_comprobante_venta = " & nro & ") "
        query &= "And (nro_suc_comprobante_venta = " & nro_suc & ") "
        query &= "And (fk_id_tipo_comprobante_venta = " & id_tipo_comprobante_venta & ") "
        query &= "And (fk_id_cliente = " & id_cliente & ") "
        query &= "And (estado_comprobante_venta = 'activo') "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then

            MensajedeError = "No se encuentra el Comprobante.!"
            MensajedeError &= vbLf
            MensajedeError &= vbLf
            MensajedeError &= "Puede que no esté cargado, esté anulado"
            MensajedeError &= vbLf
            MensajedeError &= "o que no corresponda al cliente seleccionado"
            MensajedeError &= vbLf
            MensajedeError &= vbLf
            MensajedeError &= "Verifique !!!"

            estado = False
        Else

            v_id_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_comprobante_venta"))

            v_porc_desc_comprobante_venta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_desc_comprobante_venta"))

            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Deletes the row with the given id and returns the result of eliminacion. The held fields
    ''' keep their values.
    ''' </summary>
    Public Function eliminarComprobante_Venta(ByVal id_comprobante_venta As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (id_comprobante_venta = " & id_comprobante_venta & ") "

        estado = conPostgreSQL.eliminacion(query)

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' True when any document exists for the sucursal and letra, and also for the tipo when IDTipo
    ''' is not 0. Its filters are the same as in getMayor_Nro_Comprobante, so the two agree on which
    ''' rows count.
    ''' </summary>
    Public Function existeComprobante_del_Tipo(ByVal nro_suc As Long, _
                                               ByVal letra As String, _
                                               Optional ByVal IDTipo As Long = 0) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND (tcv.letra = '" & Replace(letra, "'", "''") & "') "
        query &= "AND (cv.nro_suc_comprobante_venta = " & nro_suc & ") "
        If IDTipo <> 0 Then
            query &= "AND (cv.fk_id_tipo_comprobante_venta = " & IDTipo & ") "
        End If

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio Then
            estado = False
        Else
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Returns the highest number used for the sucursal and letra, and for the tipo when IDTipo is
    ''' not 0. MAX skips NULL numbers, so unnumbered documents do not affect it. When no numbered
    ''' row matches, MAX is NULL and util.obtenerNumeroNoNulo decides what is returned.
    ''' </summary>
    Public Function getMayor_Nro_Comprobante(ByVal nro_suc As Long, _
                                             ByVal letra As String, _
                                             Optional ByVal IDTipo As Long = 0) As Long

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT MAX(cv.nro_comprobante_venta) AS nroComprobanteVenta "
        query &= "FROM Comprobantes_Ventas AS cv, "
        query &= "Tipos_Comprobantes_Ventas AS tcv "
        query &= "WHERE cv.fk_id_tipo_comprobante_venta = tcv.id_tipo_comprobante_venta "
        query &= "AND (cv.nro_suc_comprobante_venta = " & nro_suc & ") "
        query &= "AND (tcv.letra = '" & Replace(letra, "'", "''") & "') "
        If IDTipo <> 0 Then
            query &= "AND (cv.fk_id_tipo_comprobante_venta = " & IDTipo & ") "
        End If

        conPostgreSQL.consultas(query)


        ' Assigning to the function name sets its return value. The text from obtenerNumeroNoNulo
        ' is converted to Long implicitly, and the Return below repeats the value after the
        ' connection closes.
        getMayor_Nro_Comprobante = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("nroComprobanteVenta"))

        conPostgreSQL.closeConection()

        Return getMayor_Nro_Comprobante

    End Function
    ''' <summary>
    ''' True when any document names the given operario in fk_id_operario. The vendedor subquery's
    ''' link through the client is not checked.
    ''' </summary>
    Public Function existeOperario_en_Comprobantes_Ventas(ByVal idOperario As Long) As Boolean

        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE fk_id_operario = " & idOperario & " "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            estado = False
        Else
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' True when any document uses the given depósito, in any state.
    ''' </summary>
    Public Function existeDeposito_en_Comprobantes_Ventas(ByVal idDeposito As Long) As Boolean

        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM Comprobantes_Ventas "
        query &= "WHERE (fk_id_producto_deposito = " & idDeposito & ") "

        conPostgreSQL.consultas(query)

        If conPostgreSQL.estaVacio() Then
            estado = False
        Else
            estado = True
        End If

        conPostgreSQL.closeConection()

        Return estado

    End Function
    ''' <summary>
    ''' Sets only nro_comprobante_venta of one row, for example to number a row that
    ''' guardarComprobante_Venta stored with Null. It makes no duplicate test itself;
    ''' existeComprobante_Venta_Actualizar with the row's id performs that test. Here 0 is written
    ''' as 0, not Null.
    ''' </summary>
    Public Function actualizarNumeroComprobanteVenta(ByVal idComprobanteVenta As Long, ByVal nro As Long) As Boolean
        Dim estado As Boolean

        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE Comprobantes_Ventas "
        query &= "SET nro_comprobante_venta = " & nro & " "
        query &= "WHERE (id_comprobante_venta = " & idComprobanteVenta & ")"

        estado = conPostgreSQL.actualizacion(query)

        conPostgreSQL.closeConection()

        Return estado
    End Function

End Class
