Imports ClasesConexionGestionIntegral
Public Class clsCliente

    ''' <summary>
    ''' Shared helper whose obtenerValorNoNulo and obtenerNumeroNoNulo calls wrap every column read
    ''' from a result set, in getCliente, the existence checks, validarLogueo and the tax-rate
    ''' getters.
    ''' </summary>
    Private util As New clsUtilidades

    ''' <summary>
    ''' Holds the message from the last failed check (repeated client, repeated document, client not
    ''' found, failed login). No successful call clears it, so an older message stays until
    ''' limpiarMensajedeError runs.
    ''' </summary>
    Private MensajedeError As String
    ''' <summary>
    ''' Scratch buffer for the SQL text. Every data-access method overwrites it from the start
    ''' before running its statement, so its content only has meaning during one call.
    ''' </summary>
    Private query As String

    ''' <summary>
    ''' Every client attribute is kept as a String, even ids, percentages, dates and flags. They are
    ''' turned into numbers, booleans or date literals only when an INSERT or UPDATE is built, so a
    ''' value that cannot be converted fails there and not in its setter.
    ''' </summary>
    Private v_doc_cliente As String
    Private v_nom_fan_cliente As String
    Private v_raz_soc_cliente As String
    Private v_calle_cliente As String
    Private v_nro_casa_cliente As String
    Private v_piso_cliente As String
    Private v_dpto_cliente As String
    Private v_barrio_cliente As String
    Private v_mail1_cliente As String
    Private v_mail2_cliente As String
    Private v_cp_cliente As String
    Private v_loc_cliente As String
    Private v_cel_cliente As String
    Private v_fax_cliente As String
    Private v_ib_cliente As String
    Private v_fec_ing_cliente As String
    ''' <summary>
    ''' Has no setter. It is filled only by getCliente, esDocumentoRepetido, existeClientePorRazSoc
    ''' and validarLogueo, and guardarCliente never writes it back after an insert.
    ''' </summary>
    Private v_id_cliente As String
    Private v_tel_cliente As String
    Private v_cont_cliente As String
    Private v_web_cliente As String
    Private v_obs_cliente As String
    Private v_pais_cliente As String
    Private v_fec_vencimiento As String
    Private v_codigo_verificador_cliente As String
    Private v_limite_credito As String
    ''' <summary>
    ''' Text flags that guardarCliente and actualizarCliente pass through CBool, so they must hold
    ''' text CBool accepts, such as "True", "False" or a number.
    ''' </summary>
    Private v_es_activo As String
    Private v_es_mipymes As String
    Private v_fec_nac_cliente As String
    Private v_red_social_cliente As String
    Private v_fk_id_cliente_zona As String
    ''' <summary>
    ''' Description fields and the lookup data that follows (tax type letter, CUIT requirement,
    ''' municipal rates, transport contact data, operator name) are read-only. getCliente loads them
    ''' from the joined tables, and existeCliente also fills the comprobante letter.
    ''' </summary>
    Private v_des_cliente_zona As String
    Private v_fk_id_cliente_tipo As String
    Private v_des_cliente_tipo As String
    Private v_fk_id_condicion_venta As String
    Private v_des_condicion_venta As String
    Private v_dias_condicion_venta As String
    Private v_fk_id_tipo_documento As String
    Private v_des_tipo_documento As String

    Private v_fk_id_cliente_tipo_contribuyente_muni As String
    Private v_des_cliente_tipo_contribuyente_muni As String
    Private v_porc_alicuota_percepcion As String
    Private v_porc_alicuota_retencion As String
    Private v_fk_id_tipo_iva As String
    Private v_des_tipo_iva As String
    Private v_letra_comprobante_venta As String
    Private v_requiere_cuit As String
    ''' <summary>
    ''' Transport contact details are filled only by getCliente and are never written by this class.
    ''' </summary>
    Private v_fk_id_transporte As String
    Private v_des_transporte As String
    Private v_tel_transporte As String
    Private v_dir_transporte As String
    Private v_loc_transporte As String
    Private v_porcentaje_descuento As String
    Private v_fk_id_operario As String
    Private v_porcentaje_comision_recibos As String
    Private v_porcentaje_comision_ventas As String
    Private v_fk_id_lista_precio As String
    Private v_porcentaje_descuento_items As String
    Private v_segundo_control_dias_credito As String
    Private v_primer_control_dias_credito As String
    Private v_horario_cliente As String
    Private v_des_operario As String
    ''' <summary>
    ''' Stored trimmed by guardarCliente and actualizarClave, and compared as-is by validarLogueo.
    ''' actualizarCliente does not touch this column.
    ''' </summary>
    Private v_clave_cliente As String
    Private v_fk_id_tipo_comprobante_venta As String
    Private v_porcentaje_descuento_valor_declarado_rv As String
    Private v_fec_caducidad_desc_gral As String
    Private v_orden_cliente As String
    Private v_bloquear_fac As String
    Private v_motivo_bloqueo_fac As String
    Private v_no_inlcuir_reportes_deudas As String
    Private v_porc_ganancia_cliente As String
    Private v_fk_id_provincia As String
    Private v_des_provincia As String

    ''' <summary>
    ''' The constructor leaves every field as Nothing. Call nuevoCliente or getCliente before any
    ''' getter that trims, or before guardarCliente, which trims v_clave_cliente.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal. For example,
    ''' L'Aquila becomes L''Aquila. Nothing is returned as Nothing, and VB's &amp; then concatenates
    ''' it as an empty string, so the literal becomes ''.
    ''' </summary>
    Private Function sqlTexto(ByVal valor As String) As String
        If valor Is Nothing Then
            Return valor
        End If
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Resets the editable fields to blanks before a new client is entered. v_id_cliente, the
    ''' description fields and the transport details keep whatever an earlier getCliente loaded.
    ''' </summary>
    Public Sub nuevoCliente()
        Me.v_fk_id_provincia = ""
        ' Only these three start at "0". The other numeric, id and flag fields start empty, and
        ' CLng, CDbl, CInt and CBool throw InvalidCastException on "". Each of them must therefore
        ' be set through its setter before guardarCliente.
        Me.v_porc_ganancia_cliente = "0"
        Me.v_no_inlcuir_reportes_deudas = ""
        Me.v_bloquear_fac = ""
        Me.v_motivo_bloqueo_fac = ""
        Me.v_orden_cliente = ""
        Me.v_fec_caducidad_desc_gral = ""
        Me.v_porcentaje_descuento_valor_declarado_rv = ""
        Me.v_fk_id_tipo_comprobante_venta = "0"
        ' Setting the key to "" matters because guardarCliente calls .Trim on it, which would fail
        ' on Nothing.
        Me.v_clave_cliente = ""
        Me.v_horario_cliente = ""
        Me.v_limite_credito = ""
        Me.v_fec_vencimiento = ""
        Me.v_codigo_verificador_cliente = ""
        Me.v_fk_id_tipo_documento = ""
        Me.v_fk_id_condicion_venta = ""
        Me.v_doc_cliente = ""
        Me.v_nom_fan_cliente = ""
        Me.v_es_activo = ""
        Me.v_es_mipymes = ""
        Me.v_raz_soc_cliente = ""
        Me.v_calle_cliente = ""
        Me.v_nro_casa_cliente = ""
        Me.v_piso_cliente = ""
        Me.v_dpto_cliente = ""
        Me.v_barrio_cliente = ""
        Me.v_mail1_cliente = ""
        Me.v_mail2_cliente = ""
        Me.v_cp_cliente = ""
        Me.v_loc_cliente = ""
        Me.v_cel_cliente = ""
        Me.v_ib_cliente = ""
        Me.v_fec_ing_cliente = ""
        Me.v_fax_cliente = ""
        Me.v_tel_cliente = ""
        Me.v_fk_id_tipo_iva = ""
        Me.v_cont_cliente = ""
        Me.v_fk_id_cliente_zona = ""
        Me.v_web_cliente = ""
        Me.v_obs_cliente = ""
        Me.v_fk_id_transporte = ""
        Me.v_porcentaje_descuento = ""
        Me.v_pais_cliente = ""
        Me.v_fk_id_operario = ""
        Me.v_fk_id_cliente_tipo = ""
        Me.v_porcentaje_comision_recibos = ""
        Me.v_porcentaje_comision_ventas = ""
        Me.v_fec_nac_cliente = ""
        Me.v_red_social_cliente = ""
        Me.v_fk_id_cliente_tipo_contribuyente_muni = ""
        Me.v_fk_id_lista_precio = ""
        Me.v_porcentaje_descuento_items = "0"
        Me.v_segundo_control_dias_credito = ""
        Me.v_primer_control_dias_credito = ""
    End Sub

    ''' <summary>
    ''' Builds one INSERT into clientes from the current field values, runs it on a new connection
    ''' and returns what insercion reports. The new row's id is not read back, so v_id_cliente is
    ''' unchanged afterwards.
    ''' </summary>
    Public Function guardarCliente() As Boolean
        ' Each data method replaces the shared module-level connection object with a fresh one,
        ' opens it, runs one statement and closes it. Code elsewhere that holds
        ' mdlClasesSistema.conPostgreSQL sees the object change after any call here.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        ' The column list pairs by position with the VALUES list below. A column added or moved
        ' here needs its value at the same position there.
        Me.query = "INSERT INTO clientes "
        Me.query += "(doc_cliente, "
        Me.query += "nom_fan_cliente, "
        Me.query += "raz_soc_cliente, "
        Me.query += "calle_cliente, "
        Me.query += "nro_casa_cliente, "
        Me.query += "piso_cliente, "
        Me.query += "dpto_cliente, "
        Me.query += "barrio_cliente, "
        Me.query += "mail1_cliente, "
        Me.query += "mail2_cliente, "
        Me.query += "cp_cliente, "
        Me.query += "loc_cliente, "
        Me.query += "cel_cliente, "
        Me.query += "fax_cliente, "
        Me.query += "ib_cliente, "
        Me.query += "fec_ing_cliente, "
        Me.query += "es_activo, "
        Me.query += "es_mipymes, "
        Me.query += "no_inlcuir_reportes_deudas, "
        Me.query += "bloquear_fac, "
        Me.query += "motivo_bloqueo_fac, "
        Me.query += "tel_cliente, "
        Me.query += "cont_cliente, "
        Me.query += "fk_id_provincia, "
        Me.query += "fk_id_transporte, "
        Me.query += "fk_id_cliente_zona, "
        Me.query += "fk_id_cliente_tipo, "
        Me.query += "fk_id_tipo_documento, "
        Me.query += "fk_id_lista_precio, "
        Me.query += "fk_id_cliente_tipo_contribuyente_muni, "
        Me.query += "fk_id_condicion_venta, "
        Me.query += "web_cliente, "
        Me.query += "obs_cliente, "
        Me.query += "red_social_cliente, "
        Me.query += "fec_nac_cliente, "
        Me.query += "pais_cliente, "
        Me.query += "orden_cliente, "
        Me.query += "porcentaje_descuento, "
        Me.query += "porc_ganancia_cliente, "
        Me.query += "fk_id_operario, "
        Me.query += "porcentaje_comision_recibos, "
        Me.query += "porcentaje_comision_ventas, "
        Me.query += "porcentaje_descuento_valor_declarado_rv, "
        Me.query += "primer_control_dias_credito, "
        Me.query += "segundo_control_dias_credito, "
        Me.query += "horario_cliente, "
        Me.query += "clave_cliente, "
        Me.query += "fec_caducidad_desc_gral, "
        Me.query += "limite_credito, "
        Me.query += "codigo_verificador_cliente, "
        Me.query += "fec_vencimiento, "
        Me.query += "porcentaje_descuento_items, "
        Me.query += "fk_id_tipo_comprobante_venta, "
        Me.query += "fk_id_tipo_iva) "

        ' Text columns are wrapped in quotes after sqlTexto doubles any embedded quote, so a value
        ' such as D'Arc is stored unchanged.
        Me.query += "VALUES ('" & sqlTexto(Me.v_doc_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_nom_fan_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_raz_soc_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_calle_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_nro_casa_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_piso_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_dpto_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_barrio_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_mail1_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_mail2_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_cp_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_loc_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_cel_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_fax_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_ib_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_fec_ing_cliente) & "', "
        ' CBool turns the flag text into a Boolean. Concatenating it yields the words True or
        ' False, which PostgreSQL reads as boolean literals without quotes.
        Me.query += CBool(Me.v_es_activo) & ", "
        Me.query += CBool(Me.v_es_mipymes) & ", "
        Me.query += CBool(Me.v_no_inlcuir_reportes_deudas) & ", "
        Me.query += CBool(Me.v_bloquear_fac) & ", "
        Me.query += "'" & sqlTexto(Me.v_motivo_bloqueo_fac) & "', "
        Me.query += "'" & sqlTexto(Me.v_tel_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_cont_cliente) & "', "
        ' Foreign keys go through CLng and are written unquoted. For example, "7" becomes 7, while
        ' an empty or non-numeric value throws before any SQL runs.
        Me.query += "" & CLng(Me.v_fk_id_provincia) & ", "
        Me.query += "" & CLng(Me.v_fk_id_transporte) & ", "
        Me.query += "" & CLng(Me.v_fk_id_cliente_zona) & ", "
        Me.query += "" & CLng(Me.v_fk_id_cliente_tipo) & ", "
        Me.query += "" & CLng(Me.v_fk_id_tipo_documento) & ", "
        Me.query += "" & CLng(Me.v_fk_id_lista_precio) & ", "
        Me.query += "" & CLng(Me.v_fk_id_cliente_tipo_contribuyente_muni) & ", "
        Me.query += "" & CLng(Me.v_fk_id_condicion_venta) & ", "
        Me.query += "'" & sqlTexto(Me.v_web_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_obs_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_red_social_cliente) & "', "
        ' An empty birth date becomes SQL NULL rather than '', since the setter only ever stores
        ' either "" or a date already formatted as yyyy-MM-dd.
        If Me.v_fec_nac_cliente = "" Then
            Me.query += "NULL, "
        Else
            Me.query += "'" & sqlTexto(Me.v_fec_nac_cliente) & "', "
        End If
        Me.query += "'" & sqlTexto(Me.v_pais_cliente) & "', "
        Me.query += "'" & sqlTexto(Me.v_orden_cliente) & "', "
        ' CDbl parses using the current culture and ToString(InvariantCulture) writes a dot
        ' decimal separator. On a comma-decimal system, "12,5" becomes 12.5 and is written as
        ' 12.5, so the comma cannot split the value into two SQL items.
        Me.query += "" & CDbl(Me.v_porcentaje_descuento).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "" & CDbl(Me.v_porc_ganancia_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "" & CLng(Me.v_fk_id_operario) & ", "
        Me.query += "" & CDbl(Me.v_porcentaje_comision_recibos).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "" & CDbl(Me.v_porcentaje_comision_ventas).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "" & CDbl(Me.v_porcentaje_descuento_valor_declarado_rv).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The two credit-day controls and the comprobante type use CInt, so each must fit an
        ' Int32. "30" becomes 30.
        Me.query += "" & CInt(Me.v_primer_control_dias_credito) & ", "
        Me.query += "" & CInt(Me.v_segundo_control_dias_credito) & ", "
        Me.query += "'" & sqlTexto(Me.v_horario_cliente) & "', "
        ' The key is trimmed before storing, so "abc " is saved as abc. validarLogueo compares the
        ' typed key without trimming.
        Me.query += "'" & sqlTexto(Me.v_clave_cliente.Trim) & "', "
        ' The discount-expiry date and, below, the due date use the same "" to NULL rule as the
        ' birth date. The entry date is always written quoted.
        If Me.v_fec_caducidad_desc_gral = "" Then
            Me.query += "NULL, "
        Else
            Me.query += "'" & sqlTexto(Me.v_fec_caducidad_desc_gral) & "', "
        End If
        Me.query += "" & CDbl(Me.v_limite_credito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "'" & sqlTexto(Me.v_codigo_verificador_cliente) & "', "
        If Me.v_fec_vencimiento = "" Then
            Me.query += "NULL, "
        Else
            Me.query += "'" & sqlTexto(Me.v_fec_vencimiento) & "', "
        End If
        Me.query += "" & CDbl(Me.v_porcentaje_descuento_items).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "" & CInt(Me.v_fk_id_tipo_comprobante_venta) & ", "
        Me.query += "" & CLng(Me.v_fk_id_tipo_iva) & ") "
        ' The function's result is whatever insercion returns. The connection is closed only after
        ' that call has returned.
        guardarCliente = mdlClasesSistema.conPostgreSQL.insercion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the message left by the last failed check, or Nothing if no check has failed on this
    ''' instance.
    ''' </summary>
    Public Function getMensajedeError() As String
        Return (Me.MensajedeError)
    End Function

    ''' <summary>
    ''' Call this before a new round of checks so a stale message from an earlier failure is not
    ''' shown.
    ''' </summary>
    Public Sub limpiarMensajedeError()
        Me.MensajedeError = ""
    End Sub

    '#######################################################
    'Main get / set del cliente
    '#######################################################

    Public Sub setfec_caducidad_desc_gral(ByVal fec_caducidad_desc_gral As String)
        ' A blank or whitespace-only argument clears the stored date to "". guardarCliente and
        ' actualizarCliente then write it as NULL.
        If Trim(fec_caducidad_desc_gral) = "" Then
            Me.v_fec_caducidad_desc_gral = ""
            Exit Sub
        End If
        ' CDate parses using the current culture. Format rewrites the result as yyyy-MM-dd so the
        ' SQL literal does not depend on that culture. Text that is not a date throws.
        Me.v_fec_caducidad_desc_gral = Format(CDate(fec_caducidad_desc_gral), "yyyy-MM-dd")
    End Sub

    ''' <summary>
    ''' The two flag setters below store the text unchanged. Its validity is only checked when CBool
    ''' runs during a save.
    ''' </summary>
    Public Sub setbloquear_fac(ByVal bloquear_fac As String)
        Me.v_bloquear_fac = bloquear_fac
    End Sub

    Public Sub setno_inlcuir_reportes_deudas(ByVal no_inlcuir_reportes_deudas As String)
        Me.v_no_inlcuir_reportes_deudas = no_inlcuir_reportes_deudas
    End Sub

    Public Sub setmotivo_bloqueo_fac(ByVal motivo_bloqueo_fac As String)
        Me.v_motivo_bloqueo_fac = motivo_bloqueo_fac
    End Sub

    ''' <summary>
    ''' Dashes and dots are removed so the document is stored as bare digits. For example,
    ''' 20-12345678-9 becomes 20123456789. The duplicate checks and validarLogueo compare against
    ''' this stripped form, so callers must strip the same way before calling them.
    ''' </summary>
    Public Sub setdoc_cliente(ByVal doc_cliente As String)
        Me.v_doc_cliente = doc_cliente.Replace("-", "").Replace(".", "")
    End Sub

    Public Sub sethorario_cliente(ByVal horario_cliente As String)
        Me.v_horario_cliente = horario_cliente
    End Sub

    Public Sub setnom_fan_cliente(ByVal nom_fan_cliente As String)
        Me.v_nom_fan_cliente = nom_fan_cliente
    End Sub

    Public Sub setraz_soc_cliente(ByVal raz_soc_cliente As String)
        ' Most text setters trim surrounding spaces. They call .Trim on the argument directly, so
        ' passing Nothing throws NullReferenceException. setobs_cliente is the exception.
        Me.v_raz_soc_cliente = raz_soc_cliente.Trim
    End Sub

    Public Sub setcalle_cliente(ByVal calle_cliente As String)
        Me.v_calle_cliente = calle_cliente.Trim
    End Sub

    Public Sub setnro_casa_cliente(ByVal nro_casa_cliente As String)
        Me.v_nro_casa_cliente = nro_casa_cliente.Trim
    End Sub

    Public Sub setpiso_cliente(ByVal piso_cliente As String)
        Me.v_piso_cliente = piso_cliente.Trim
    End Sub

    ''' <summary>
    ''' Stored as given. A later save needs text CBool accepts.
    ''' </summary>
    Public Sub setes_activo(ByVal es_activo As String)
        Me.v_es_activo = es_activo
    End Sub

    Public Sub setes_mipymes(ByVal es_mipymes As String)
        Me.v_es_mipymes = es_mipymes
    End Sub

    Public Sub setdpto_cliente(ByVal dpto_cliente As String)
        Me.v_dpto_cliente = dpto_cliente.Trim
    End Sub

    Public Sub setpais_cliente(ByVal pais_cliente As String)
        Me.v_pais_cliente = pais_cliente.Trim
    End Sub

    Public Sub setorden_cliente(ByVal orden_cliente As String)
        Me.v_orden_cliente = orden_cliente.Trim
    End Sub

    Public Sub setmail1_cliente(ByVal mail1_cliente As String)
        Me.v_mail1_cliente = mail1_cliente.Trim.ToLower
    End Sub

    Public Sub setmail2_cliente(ByVal mail2_cliente As String)
        Me.v_mail2_cliente = mail2_cliente.Trim.ToLower
    End Sub

    Public Sub setbarrio_cliente(ByVal barrio_cliente As String)
        Me.v_barrio_cliente = barrio_cliente.Trim
    End Sub

    Public Sub setcp_cliente(ByVal cp_cliente As String)
        Me.v_cp_cliente = cp_cliente.Trim
    End Sub

    Public Sub setobs_cliente(ByVal obs_cliente As String)
        ' A Nothing argument leaves the previous observation in place instead of throwing.
        If obs_cliente Is Nothing Then
            Exit Sub
        End If
        Me.v_obs_cliente = obs_cliente.Trim
    End Sub

    Public Sub setfk_id_provincia(ByVal fk_id_provincia As String)
        Me.v_fk_id_provincia = fk_id_provincia
    End Sub

    Public Sub setloc_cliente(ByVal loc_cliente As String)
        Me.v_loc_cliente = loc_cliente.Trim
    End Sub

    Public Sub setcel_cliente(ByVal cel_cliente As String)
        Me.v_cel_cliente = cel_cliente.Trim
    End Sub

    Public Sub setfax_cliente(ByVal fax_cliente As String)
        Me.v_fax_cliente = fax_cliente.Trim
    End Sub

    Public Sub setib_cliente(ByVal ib_cliente As String)
        ' The IB number is trimmed and loses its dashes and dots, the same way setdoc_cliente
        ' treats the document number.
        Me.v_ib_cliente = ib_cliente.Trim.Replace("-", "").Replace(".", "")
    End Sub

    Public Sub setcodigo_verificador_cliente(ByVal codigo_verificador_cliente As String)
        Me.v_codigo_verificador_cliente = codigo_verificador_cliente.Trim
    End Sub

    Public Sub setred_social_cliente(ByVal red_social_cliente As String)
        Me.v_red_social_cliente = red_social_cliente.Trim
    End Sub

    Public Sub setfec_vencimiento(ByVal fec_vencimiento As String)
        ' Unlike setfec_caducidad_desc_gral, a blank argument returns without touching the field.
        ' A due date loaded by getCliente therefore stays, and only nuevoCliente clears it.
        If Trim(fec_vencimiento) = "" Then
            Exit Sub
        End If
        ' Normalised through CDate and Format to yyyy-MM-dd, so the value is ready to be quoted
        ' into SQL.
        Me.v_fec_vencimiento = Format(CDate(fec_vencimiento), "yyyy-MM-dd")
    End Sub

    Public Sub setfec_nac_cliente(ByVal fec_nac_cliente As String)
        ' A blank birth date is ignored in the same way, so the field keeps its previous value.
        If Trim(fec_nac_cliente) = "" Then
            Exit Sub
        End If
        Me.v_fec_nac_cliente = Format(CDate(fec_nac_cliente), "yyyy-MM-dd")
    End Sub

    Public Sub setfec_ing_cliente(ByVal fec_ing_cliente As String)
        ' There is no blank check here. An empty or non-date string makes CDate throw, so the
        ' caller must always pass a parsable entry date.
        Me.v_fec_ing_cliente = Format(CDate(fec_ing_cliente), "yyyy-MM-dd")
    End Sub

    Public Sub settel_cliente(ByVal tel_cliente As String)
        Me.v_tel_cliente = tel_cliente.Trim
    End Sub

    Public Sub setcont_cliente(ByVal cont_cliente As String)
        Me.v_cont_cliente = cont_cliente.Trim
    End Sub

    ''' <summary>
    ''' The id setters below store the raw text. CLng or CInt converts it when the row is saved, so
    ''' a non-numeric id fails at save time.
    ''' </summary>
    Public Sub setfk_id_cliente_zona(ByVal fk_id_cliente_zona As String)
        Me.v_fk_id_cliente_zona = fk_id_cliente_zona
    End Sub

    Public Sub setfk_id_transporte(ByVal fk_id_transporte As String)
        Me.v_fk_id_transporte = fk_id_transporte
    End Sub

    Public Sub setfk_id_cliente_tipo(ByVal fk_id_cliente_tipo As String)
        Me.v_fk_id_cliente_tipo = fk_id_cliente_tipo
    End Sub

    Public Sub setfk_id_tipo_documento(ByVal fk_id_tipo_documento As String)
        Me.v_fk_id_tipo_documento = fk_id_tipo_documento
    End Sub

    Public Sub setfk_id_condicion_venta(ByVal fk_id_condicion_venta As String)
        Me.v_fk_id_condicion_venta = fk_id_condicion_venta
    End Sub

    Public Sub setweb_cliente(ByVal web_cliente As String)
        Me.v_web_cliente = web_cliente.Trim
    End Sub

    Public Sub setfk_id_tipo_iva(ByVal fk_id_tipo_iva As String)
        Me.v_fk_id_tipo_iva = fk_id_tipo_iva
    End Sub

    ''' <summary>
    ''' Percentages are stored as entered, in the current culture's format, and converted by CDbl
    ''' when saved.
    ''' </summary>
    Public Sub setporcentaje_comision_recibos(ByVal porcentaje_comision_recibos As String)
        Me.v_porcentaje_comision_recibos = porcentaje_comision_recibos
    End Sub

    Public Sub setporcentaje_comision_ventas(ByVal porcentaje_comision_ventas As String)
        Me.v_porcentaje_comision_ventas = porcentaje_comision_ventas
    End Sub

    Public Sub setporcentaje_descuento(ByVal porcentaje_descuento As String)
        Me.v_porcentaje_descuento = porcentaje_descuento
    End Sub

    Public Sub setporcentaje_descuento_items(ByVal porcentaje_descuento_items As String)
        Me.v_porcentaje_descuento_items = porcentaje_descuento_items
    End Sub

    ''' <summary>
    ''' Credit-day controls must later pass CInt.
    ''' </summary>
    Public Sub setprimer_control_dias_credito(ByVal primer_control_dias_credito As String)
        Me.v_primer_control_dias_credito = primer_control_dias_credito
    End Sub

    Public Sub setsegundo_control_dias_credito(ByVal segundo_control_dias_credito As String)
        Me.v_segundo_control_dias_credito = segundo_control_dias_credito
    End Sub

    ''' <summary>
    ''' The credit limit must later pass CDbl, and an empty value throws at save time.
    ''' </summary>
    Public Sub setlimite_credito(ByVal limite_credito As String)
        Me.v_limite_credito = limite_credito
    End Sub

    Public Sub setfk_id_operario(ByVal fk_id_operario As String)
        Me.v_fk_id_operario = fk_id_operario
    End Sub

    Public Sub setfk_id_cliente_tipo_contribuyente_muni(ByVal fk_id_cliente_tipo_contribuyente_muni As String)
        Me.v_fk_id_cliente_tipo_contribuyente_muni = fk_id_cliente_tipo_contribuyente_muni
    End Sub

    Public Sub setfk_id_lista_precio(ByVal fk_id_lista_precio As String)
        Me.v_fk_id_lista_precio = fk_id_lista_precio
    End Sub

    ''' <summary>
    ''' This id is converted with CInt, unlike the other ids, which use CLng.
    ''' </summary>
    Public Sub setfk_id_tipo_comprobante_venta(ByVal fk_id_tipo_comprobante_venta As String)
        Me.v_fk_id_tipo_comprobante_venta = fk_id_tipo_comprobante_venta
    End Sub

    Public Sub setporcentaje_descuento_valor_declarado_rv(ByVal porcentaje_descuento_valor_declarado_rv As String)
        Me.v_porcentaje_descuento_valor_declarado_rv = porcentaje_descuento_valor_declarado_rv
    End Sub

    Public Sub setporc_ganancia_cliente(ByVal porc_ganancia_cliente As String)
        Me.v_porc_ganancia_cliente = porc_ganancia_cliente
    End Sub

    '##############################################################
    'Actualizar condición de IVA
    '##############################################################

    Public Function actualizarSitIVA(ByVal idCliente As Long, ByVal idSitIVA As Long) As Boolean
        ' Each single-column update below follows the same pattern: fresh shared connection, one
        ' UPDATE keyed by id_cliente, and a Boolean result taken from actualizacion. The ids
        ' arrive as Long, so they are concatenated as plain integers.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' The new IVA type id is written directly. Only getSituacion_IVA and the joins read this
        ' column afterwards.
        Me.query += "Set fk_id_tipo_iva = " & idSitIVA & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarSitIVA = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    '#######################################################################
    'Actualizar localidad
    '#######################################################################

    Public Function actualizarLocalidad(ByVal idCliente As Long, ByVal strLocalidad As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' The locality is quoted and escaped through sqlTexto.
        Me.query += "Set loc_cliente = '" & sqlTexto(strLocalidad) & "' "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarLocalidad = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    '#############################################################################
    'Actualizar cp
    '#############################################################################

    Public Function actualizarCP(ByVal idCliente As Long, ByVal strCP As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' The postal code is written as text and quoted, so leading zeros survive.
        Me.query += "Set cp_cliente = '" & sqlTexto(strCP) & "' "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarCP = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    '#############################################################
    'Actualizar Provincia
    '#############################################################

    Public Function actualizarProvincia(ByVal idCliente As Long, ByVal IDProv As Long) As Boolean
        ' Changes only the province link. The province name shown by getCliente comes from the
        ' provincias join on its next call.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "SET fk_id_provincia = " & IDProv & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarProvincia = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    '###################################################
    'Actualizar Barrio
    '###################################################

    Public Function actualizarBarrio(ByVal idCliente As Long, ByVal strBarrio As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' Writes only the neighbourhood column. No other part of the address is touched.
        Me.query += "Set barrio_cliente = '" & sqlTexto(strBarrio) & "' "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarBarrio = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Writes the operator and both commission percentages from fields already on this instance.
    ''' setfk_id_operario and the two commission setters must run first, or CLng and CDbl throw on
    ''' empty or Nothing values.
    ''' </summary>
    Public Function actualizarComisionesVendedor(ByVal idCliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "SET "
        Me.query += "fk_id_operario = " & CLng(Me.v_fk_id_operario) & ", "
        ' Both percentages are written with a dot decimal separator, as in guardarCliente.
        Me.query += "porcentaje_comision_recibos = " & CDbl(Me.v_porcentaje_comision_recibos).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porcentaje_comision_ventas = " & CDbl(Me.v_porcentaje_comision_ventas).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"
        actualizarComisionesVendedor = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    '#############################################
    'Actualizar Lista
    '#############################################

    Public Function actualizarListaPrecio(ByVal idCliente As Long, ByVal idLista As Long) As Boolean
        ' Reassigns the client's price list. existeListaPrecio_en_Cliente sees the change on its
        ' next query.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "Set fk_id_lista_precio = " & idLista & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarListaPrecio = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The remaining single-link updates, down to actualizarZona, differ only in the column set.
    ''' </summary>
    Public Function actualizarTipoDocumento(ByVal idCliente As Long, ByVal idTipoDoc As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "Set fk_id_tipo_documento = " & idTipoDoc & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarTipoDocumento = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    Public Function actualizarCondicionVenta(ByVal idCliente As Long, ByVal idCondVenta As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "Set fk_id_condicion_venta = " & idCondVenta & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarCondicionVenta = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    Public Function actualizarTransporte(ByVal idCliente As Long, ByVal idTransporte As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "Set fk_id_transporte = " & idTransporte & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarTransporte = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    Public Function actualizarTipo(ByVal idCliente As Long, ByVal idTipo As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "Set fk_id_cliente_tipo = " & idTipo & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarTipo = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    Public Function actualizarZona(ByVal idCliente As Long, ByVal idZ As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "Set fk_id_cliente_zona = " & idZ & " "
        Me.query += "WHERE id_cliente = " & idCliente & ""
        actualizarZona = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Rewrites almost every stored column of the client from the fields on this instance. It is
    ''' meant to follow getCliente plus setter calls, because any field left empty that goes through
    ''' CLng, CDbl, CInt or CBool throws before the UPDATE is sent.
    ''' </summary>
    Public Function actualizarCliente(ByVal idCliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' The document is written as it sits in the field. The setter has already removed dashes
        ' and dots.
        Me.query += "SET doc_cliente = '" & sqlTexto(Me.v_doc_cliente) & "', "
        Me.query += "raz_soc_cliente = '" & sqlTexto(Me.v_raz_soc_cliente) & "', "
        Me.query += "nom_fan_cliente = '" & sqlTexto(Me.v_nom_fan_cliente) & "', "
        Me.query += "calle_cliente = '" & sqlTexto(Me.v_calle_cliente) & "', "
        Me.query += "nro_casa_cliente = '" & sqlTexto(Me.v_nro_casa_cliente) & "', "
        Me.query += "piso_cliente = '" & sqlTexto(Me.v_piso_cliente) & "', "
        Me.query += "dpto_cliente = '" & sqlTexto(Me.v_dpto_cliente) & "', "
        Me.query += "barrio_cliente = '" & sqlTexto(Me.v_barrio_cliente) & "', "
        Me.query += "mail1_cliente = '" & sqlTexto(Me.v_mail1_cliente) & "', "
        Me.query += "mail2_cliente = '" & sqlTexto(Me.v_mail2_cliente) & "', "
        ' The four flags use CBool and are written as unquoted True or False.
        Me.query += "es_activo = " & CBool(Me.v_es_activo) & ", "
        Me.query += "es_mipymes = " & CBool(Me.v_es_mipymes) & ", "
        Me.query += "no_inlcuir_reportes_deudas = " & CBool(Me.v_no_inlcuir_reportes_deudas) & ", "
        Me.query += "bloquear_fac = " & CBool(Me.v_bloquear_fac) & ", "
        Me.query += "motivo_bloqueo_fac = '" & sqlTexto(Me.v_motivo_bloqueo_fac) & "', "
        Me.query += "cp_cliente = '" & sqlTexto(Me.v_cp_cliente) & "', "
        Me.query += "horario_cliente = '" & sqlTexto(Me.v_horario_cliente) & "', "
        Me.query += "loc_cliente = '" & sqlTexto(Me.v_loc_cliente) & "', "
        Me.query += "cel_cliente = '" & sqlTexto(Me.v_cel_cliente) & "', "
        Me.query += "fax_cliente = '" & sqlTexto(Me.v_fax_cliente) & "', "
        Me.query += "ib_cliente = '" & sqlTexto(Me.v_ib_cliente) & "', "
        ' The entry date is quoted with no NULL branch, so the field must hold a formatted date.
        Me.query += "fec_ing_cliente = '" & sqlTexto(Me.v_fec_ing_cliente) & "', "
        Me.query += "tel_cliente = '" & sqlTexto(Me.v_tel_cliente) & "', "
        Me.query += "cont_cliente = '" & sqlTexto(Me.v_cont_cliente) & "', "
        ' Foreign keys are converted with CLng, so each must be numeric text.
        Me.query += "fk_id_provincia = " & CLng(Me.v_fk_id_provincia) & ", "
        Me.query += "fk_id_cliente_zona = " & CLng(Me.v_fk_id_cliente_zona) & ", "
        Me.query += "fk_id_cliente_tipo = " & CLng(Me.v_fk_id_cliente_tipo) & ", "
        Me.query += "fk_id_transporte = " & CLng(Me.v_fk_id_transporte) & ", "
        Me.query += "fk_id_tipo_documento = " & CLng(Me.v_fk_id_tipo_documento) & ", "
        Me.query += "fk_id_condicion_venta = " & CLng(Me.v_fk_id_condicion_venta) & ", "
        Me.query += "fk_id_cliente_tipo_contribuyente_muni = " & CLng(Me.v_fk_id_cliente_tipo_contribuyente_muni) & ", "
        Me.query += "fk_id_operario = " & CLng(Me.v_fk_id_operario) & ", "
        Me.query += "fk_id_lista_precio = " & CLng(Me.v_fk_id_lista_precio) & ", "
        Me.query += "orden_cliente = '" & sqlTexto(Me.v_orden_cliente) & "', "
        Me.query += "web_cliente = '" & sqlTexto(Me.v_web_cliente) & "', "
        Me.query += "obs_cliente = '" & sqlTexto(Me.v_obs_cliente) & "', "
        Me.query += "pais_cliente = '" & sqlTexto(Me.v_pais_cliente) & "', "
        ' Money and percentage values use invariant formatting with a dot decimal separator, for
        ' the same reason as in guardarCliente.
        Me.query += "limite_credito = " & CDbl(Me.v_limite_credito).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porcentaje_descuento = " & CDbl(Me.v_porcentaje_descuento).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porcentaje_descuento_items = " & CDbl(Me.v_porcentaje_descuento_items).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porcentaje_comision_recibos = " & CDbl(Me.v_porcentaje_comision_recibos).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porcentaje_comision_ventas = " & CDbl(Me.v_porcentaje_comision_ventas).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porcentaje_descuento_valor_declarado_rv = " & CDbl(Me.v_porcentaje_descuento_valor_declarado_rv).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        Me.query += "porc_ganancia_cliente = " & CDbl(Me.v_porc_ganancia_cliente).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The credit-day controls and comprobante type go through CInt.
        Me.query += "primer_control_dias_credito = " & CInt(Me.v_primer_control_dias_credito) & ", "
        Me.query += "segundo_control_dias_credito = " & CInt(Me.v_segundo_control_dias_credito) & ", "
        Me.query += "fk_id_tipo_comprobante_venta = " & CInt(Me.v_fk_id_tipo_comprobante_venta) & ", "
        Me.query += "codigo_verificador_cliente = '" & sqlTexto(Me.v_codigo_verificador_cliente) & "', "
        Me.query += "red_social_cliente = '" & sqlTexto(Me.v_red_social_cliente) & "', "
        ' The three optional dates become NULL when their field is "". Otherwise the yyyy-MM-dd
        ' text from the setter or from getCliente is written quoted.
        If Me.v_fec_caducidad_desc_gral = "" Then
            Me.query += "fec_caducidad_desc_gral = NULL, "
        Else
            Me.query += "fec_caducidad_desc_gral = '" & sqlTexto(Me.v_fec_caducidad_desc_gral) & "', "
        End If
        If Me.v_fec_nac_cliente = "" Then
            Me.query += "fec_nac_cliente = NULL, "
        Else
            Me.query += "fec_nac_cliente = '" & sqlTexto(Me.v_fec_nac_cliente) & "', "
        End If
        If Me.v_fec_vencimiento = "" Then
            Me.query += "fec_vencimiento = NULL, "
        Else
            Me.query += "fec_vencimiento = '" & sqlTexto(Me.v_fec_vencimiento) & "', "
        End If
        ' The last assignment has no trailing comma, so a new SET column must be added above this
        ' line.
        Me.query += "fk_id_tipo_iva = " & CLng(Me.v_fk_id_tipo_iva) & " "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"
        ' Returns actualizacion's result. The key key is not part of this statement and is changed
        ' only through actualizarClave.
        actualizarCliente = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Updates just the address and contact columns, including mail1 and the province link, from
    ''' the instance fields. CLng on the province must succeed.
    ''' </summary>
    Public Function actualizarClienteDomicilio(ByVal idCliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' Every text value here goes through sqlTexto, so quotes in street or neighbourhood names
        ' are doubled.
        Me.query += "SET calle_cliente = '" & sqlTexto(Me.v_calle_cliente) & "', "
        Me.query += "nro_casa_cliente = '" & sqlTexto(Me.v_nro_casa_cliente) & "', "
        Me.query += "piso_cliente = '" & sqlTexto(Me.v_piso_cliente) & "', "
        Me.query += "dpto_cliente = '" & sqlTexto(Me.v_dpto_cliente) & "', "
        Me.query += "barrio_cliente = '" & sqlTexto(Me.v_barrio_cliente) & "', "
        Me.query += "mail1_cliente = '" & sqlTexto(Me.v_mail1_cliente) & "', "
        Me.query += "fk_id_provincia = " & CLng(Me.v_fk_id_provincia) & ", "
        Me.query += "cp_cliente = '" & sqlTexto(Me.v_cp_cliente) & "', "
        Me.query += "loc_cliente = '" & sqlTexto(Me.v_loc_cliente) & "', "
        Me.query += "cel_cliente = '" & sqlTexto(Me.v_cel_cliente) & "', "
        Me.query += "tel_cliente = '" & sqlTexto(Me.v_tel_cliente) & "' "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"
        actualizarClienteDomicilio = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    '################################################
    'Actualizar porcentaje de ganancia
    '################################################

    Public Sub actualizarPorcGanancia(ByVal idCliente As Long, ByVal dblPorc As Double)
        ' This is a Sub, so the caller cannot learn whether the update succeeded.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' The percentage is formatted invariantly but sent inside quotes. PostgreSQL converts the
        ' quoted text to the column's numeric type, so 12.5 arrives as '12.5'.
        Me.query += "SET porc_ganancia_cliente = '" & dblPorc.ToString(System.Globalization.CultureInfo.InvariantCulture) & "' "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"
        ' The result of actualizacion is discarded.
        mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Sub

    '################################################
    'Actualizar clave
    '################################################

    Public Sub actualizarClave(ByVal idCliente As Long, ByVal strClave As String)
        ' Replaces the stored key with the trimmed value. Passing Nothing throws at strClave.Trim.
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' Trimming here matches guardarCliente, so the key is stored the same way whichever path
        ' sets it.
        Me.query += "SET clave_cliente = '" & sqlTexto(strClave.Trim) & "' "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"
        mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Sub

    ''' <summary>
    ''' The trimming getters call .Trim on their field. They need the field to hold a string, which
    ''' nuevoCliente or getCliente provide.
    ''' </summary>
    Public Function getfec_caducidad_desc_gral() As String
        Return (Me.v_fec_caducidad_desc_gral.Trim)
    End Function

    ''' <summary>
    ''' The transport getters return what getCliente loaded, and Nothing before getCliente runs.
    ''' </summary>
    Public Function getdir_transporte() As String
        Return (Me.v_dir_transporte)
    End Function

    Public Function getloc_transporte() As String
        Return (Me.v_loc_transporte)
    End Function

    Public Function gettel_transporte() As String
        Return (Me.v_tel_transporte)
    End Function

    ''' <summary>
    ''' Returns the flag text as loaded or set. It is not converted to a Boolean.
    ''' </summary>
    Public Function getes_activo() As String
        Return (Me.v_es_activo)
    End Function

    Public Function getes_mipymes() As String
        Return (Me.v_es_mipymes)
    End Function

    ''' <summary>
    ''' Holds the id from the most recent getCliente, esDocumentoRepetido hit,
    ''' existeClientePorRazSoc hit or successful validarLogueo.
    ''' </summary>
    Public Function getid_cliente() As String
        Return (Me.v_id_cliente)
    End Function

    ''' <summary>
    ''' Getters on text columns trim on the way out, even though getCliente stores values untrimmed.
    ''' </summary>
    Public Function getnom_fan_cliente() As String
        Return (Me.v_nom_fan_cliente.Trim)
    End Function

    Public Function getclave_cliente() As String
        Return (Me.v_clave_cliente.Trim)
    End Function

    Public Function gethorario_cliente() As String
        Return (Me.v_horario_cliente.Trim)
    End Function

    Public Function getdoc_cliente() As String
        Return (Me.v_doc_cliente.Trim)
    End Function

    Public Function getraz_soc_cliente() As String
        Return (Me.v_raz_soc_cliente.Trim)
    End Function

    Public Function getcalle_cliente() As String
        Return (Me.v_calle_cliente.Trim)
    End Function

    Public Function getnro_casa_cliente() As String
        Return (Me.v_nro_casa_cliente.Trim)
    End Function

    Public Function getpiso_cliente() As String
        Return (Me.v_piso_cliente.Trim)
    End Function

    Public Function getdpto_cliente() As String
        Return (Me.v_dpto_cliente.Trim)
    End Function

    Public Function getbarrio_cliente() As String
        Return (Me.v_barrio_cliente.Trim)
    End Function

    Public Function getmail1_cliente() As String
        Return (Me.v_mail1_cliente.Trim)
    End Function

    Public Function getmail2_cliente() As String
        Return (Me.v_mail2_cliente.Trim)
    End Function

    ''' <summary>
    ''' The verification code, dates and numeric getters return the stored text untrimmed.
    ''' </summary>
    Public Function getcodigo_verificador_cliente() As String
        Return (Me.v_codigo_verificador_cliente)
    End Function

    ''' <summary>
    ''' Returns either "" or a date string. Its format is yyyy-MM-dd when set through the setter,
    ''' and whatever the connection layer returned when loaded by getCliente.
    ''' </summary>
    Public Function getfec_vencimiento() As String
        Return (Me.v_fec_vencimiento)
    End Function

    Public Function getcp_cliente() As String
        Return (Me.v_cp_cliente.Trim)
    End Function

    Public Function getloc_cliente() As String
        Return (Me.v_loc_cliente.Trim)
    End Function

    Public Function getcel_cliente() As String
        Return (Me.v_cel_cliente.Trim)
    End Function

    Public Function getfax_cliente() As String
        Return (Me.v_fax_cliente.Trim)
    End Function

    Public Function getib_cliente() As String
        Return (Me.v_ib_cliente.Trim)
    End Function


    Public Function getfec_ing_cliente() As String
        Return (Me.v_fec_ing_cliente)
    End Function

    Public Function gettel_cliente() As String
        Return (Me.v_tel_cliente.Trim)
    End Function

    Public Function getcont_cliente() As String
        Return (Me.v_cont_cliente.Trim)
    End Function

    Public Function getfk_id_cliente_zona() As String
        Return (Me.v_fk_id_cliente_zona)
    End Function

    Public Function getfk_id_cliente_tipo() As String
        Return (Me.v_fk_id_cliente_tipo)
    End Function

    ''' <summary>
    ''' Description getters depend on getCliente having run, and those that trim throw on Nothing if
    ''' it has not.
    ''' </summary>
    Public Function getdes_cliente_tipo() As String
        Return (Me.v_des_cliente_tipo)
    End Function

    Public Function getfk_id_cliente_tipo_contribuyente_muni() As String
        Return (Me.v_fk_id_cliente_tipo_contribuyente_muni)
    End Function

    Public Function getdes_cliente_tipo_contribuyente_muni() As String
        Return (Me.v_des_cliente_tipo_contribuyente_muni)
    End Function

    Public Function getfk_id_transporte() As String
        Return (Me.v_fk_id_transporte)
    End Function

    Public Function getdes_transporte() As String
        Return (Me.v_des_transporte)
    End Function

    Public Function getfk_id_tipo_comprobante_venta() As String
        Return (Me.v_fk_id_tipo_comprobante_venta)
    End Function

    Public Function getfk_id_condicion_venta() As String
        Return (Me.v_fk_id_condicion_venta)
    End Function

    Public Function getdes_cliente_zona() As String
        Return (Me.v_des_cliente_zona.Trim)
    End Function

    Public Function getfk_id_tipo_documento() As String
        Return (Me.v_fk_id_tipo_documento)
    End Function

    Public Function getdes_tipo_documento() As String
        Return (Me.v_des_tipo_documento.Trim)
    End Function

    Public Function getdes_condicion_venta() As String
        Return (Me.v_des_condicion_venta.Trim)
    End Function

    Public Function getpais_cliente() As String
        Return (Me.v_pais_cliente)
    End Function

    Public Function getweb_cliente() As String
        Return (Me.v_web_cliente.Trim)
    End Function

    Public Function getobs_cliente() As String
        Return (Me.v_obs_cliente.Trim)
    End Function

    Public Function getfk_id_lista_precio() As String
        Return (Me.v_fk_id_lista_precio)
    End Function

    Public Function getfk_id_tipo_iva() As String
        Return (Me.v_fk_id_tipo_iva)
    End Function

    Public Function getdes_tipo_iva() As String
        Return (Me.v_des_tipo_iva.Trim)
    End Function

    ''' <summary>
    ''' Filled by getCliente or by a successful existeCliente.
    ''' </summary>
    Public Function getletra_comprobante_venta() As String
        Return (Me.v_letra_comprobante_venta)
    End Function

    Public Function getporcentaje_descuento() As String
        Return (Me.v_porcentaje_descuento)
    End Function

    Public Function getporcentaje_descuento_items() As String
        Return (Me.v_porcentaje_descuento_items)
    End Function

    Public Function getporc_ganancia_cliente() As String
        Return (Me.v_porc_ganancia_cliente)
    End Function

    Public Function getfk_id_operario() As String
        Return (Me.v_fk_id_operario)
    End Function

    Public Function getporcentaje_comision_recibos() As String
        Return (Me.v_porcentaje_comision_recibos)
    End Function

    Public Function getporcentaje_comision_ventas() As String
        Return (Me.v_porcentaje_comision_ventas)
    End Function

    Public Function getlimite_credito() As String
        Return (Me.v_limite_credito)
    End Function

    Public Function getorden_cliente() As String
        Return (Me.v_orden_cliente)
    End Function

    ''' <summary>
    ''' Filled only by getCliente from the joined condiciones_venta row.
    ''' </summary>
    Public Function getdias_condicion_venta() As String
        Return (Me.v_dias_condicion_venta)
    End Function

    ''' <summary>
    ''' Both municipal rates come from the joined contributor-type row in getCliente.
    ''' </summary>
    Public Function getporc_alicuota_percepcion() As String
        Return (Me.v_porc_alicuota_percepcion)
    End Function

    Public Function getporc_alicuota_retencion() As String
        Return (Me.v_porc_alicuota_retencion)
    End Function

    ''' <summary>
    ''' Filled only by getCliente from tipos_iva.
    ''' </summary>
    Public Function getrequiere_cuit() As String
        Return (Me.v_requiere_cuit)
    End Function
    Public Function getfec_nac_cliente() As String
        Return (Me.v_fec_nac_cliente)
    End Function
    Public Function getred_social_cliente() As String
        Return (Me.v_red_social_cliente)
    End Function
    Public Function getprimer_control_dias_credito() As String
        Return (Me.v_primer_control_dias_credito)
    End Function
    Public Function getsegundo_control_dias_credito() As String
        Return (Me.v_segundo_control_dias_credito)
    End Function
    ''' <summary>
    ''' Filled only by getCliente, from the correlated subquery on Operarios.
    ''' </summary>
    Public Function getdes_operario() As String
        Return (Me.v_des_operario)
    End Function

    Public Function getporcentaje_descuento_valor_declarado_rv() As String
        Return (Me.v_porcentaje_descuento_valor_declarado_rv)
    End Function

    Public Function getno_inlcuir_reportes_deudas() As String
        Return (Me.v_no_inlcuir_reportes_deudas)
    End Function

    Public Function getbloquear_fac() As String
        Return (Me.v_bloquear_fac)
    End Function

    Public Function getmotivo_bloqueo_fac() As String
        Return (Me.v_motivo_bloqueo_fac)
    End Function

    Public Function getfk_id_provincia() As String
        Return (Me.v_fk_id_provincia)
    End Function

    Public Function getdes_provincia() As String
        Return (Me.v_des_provincia)
    End Function

    ''' <summary>
    ''' Loads one client, together with the descriptions of every linked lookup row, into this
    ''' instance's fields. The WHERE clause inner-joins the client with eight lookup tables, so the
    ''' query returns a row only when every one of those links points at an existing row.
    ''' </summary>
    Public Sub getCliente(ByVal idCliente As Long)
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT c.id_cliente, "
        Me.query += "c.doc_cliente, "
        Me.query += "c.nom_fan_cliente, "
        Me.query += "c.raz_soc_cliente, "
        Me.query += "c.es_activo, "
        Me.query += "c.es_mipymes, "
        Me.query += "c.no_inlcuir_reportes_deudas, "
        Me.query += "c.calle_cliente, "
        Me.query += "c.nro_casa_cliente, "
        Me.query += "c.piso_cliente, "
        Me.query += "c.dpto_cliente, "
        Me.query += "c.barrio_cliente, "
        Me.query += "c.mail1_cliente, "
        Me.query += "c.mail2_cliente, "
        Me.query += "c.cp_cliente, "
        Me.query += "c.loc_cliente, "
        Me.query += "c.red_social_cliente, "
        Me.query += "c.fec_nac_cliente, "
        Me.query += "c.cel_cliente, "
        Me.query += "c.fax_cliente, "
        Me.query += "c.ib_cliente, "
        Me.query += "c.fec_ing_cliente, "
        Me.query += "c.tel_cliente, "
        Me.query += "c.codigo_verificador_cliente, "
        Me.query += "c.fec_vencimiento, "
        Me.query += "c.cont_cliente, "
        Me.query += "c.horario_cliente, "
        Me.query += "c.fk_id_tipo_comprobante_venta, "
        Me.query += "c.fk_id_cliente_zona, "
        Me.query += "cz.des_cliente_zona, "
        Me.query += "c.fk_id_cliente_tipo, "
        Me.query += "prov.des_provincia, "
        Me.query += "ct.des_cliente_tipo, "
        Me.query += "c.fk_id_condicion_venta, "
        Me.query += "cv.des_condicion_venta, "
        Me.query += "cv.dias_condicion_venta, "
        Me.query += "c.bloquear_fac, "
        Me.query += "c.motivo_bloqueo_fac, "
        Me.query += "c.web_cliente, "
        Me.query += "c.obs_cliente, "
        Me.query += "c.pais_cliente, "
        Me.query += "c.limite_credito, "
        Me.query += "c.primer_control_dias_credito, "
        Me.query += "c.segundo_control_dias_credito, "
        Me.query += "c.fk_id_tipo_documento, "
        Me.query += "c.porcentaje_descuento, "
        Me.query += "c.porcentaje_descuento_items, "
        Me.query += "c.porcentaje_descuento_valor_declarado_rv, "
        Me.query += "c.porc_ganancia_cliente, "
        Me.query += "td.des_tipo_documento, "
        Me.query += "c.fk_id_cliente_tipo_contribuyente_muni, "
        Me.query += "ctcm.des_cliente_tipo_contribuyente_muni, "
        Me.query += "ctcm.porc_alicuota_percepcion, "
        Me.query += "ctcm.porc_alicuota_retencion, "
        Me.query += "c.fk_id_transporte, "
        Me.query += "t.des_transporte, "
        Me.query += "t.dir_transporte, "
        Me.query += "t.tel_transporte, "
        Me.query += "t.loc_transporte, "
        Me.query += "c.fk_id_lista_precio, "
        Me.query += "c.fk_id_operario, "
        Me.query += "c.porcentaje_comision_recibos, "
        Me.query += "c.porcentaje_comision_ventas, "
        Me.query += "c.fk_id_tipo_iva, "
        Me.query += "c.clave_cliente, "
        Me.query += "c.orden_cliente, "
        Me.query += "ti.des_tipo_iva, "
        Me.query += "ti.requiere_cuit, "
        Me.query += "c.fec_caducidad_desc_gral, "
        Me.query += "c.fk_id_provincia, "
        Me.query += "ti.letra_comprobante_venta, "
        ' The operator name comes from a scalar subquery instead of a join, so a client without a
        ' matching operator still returns a row, with des_operario NULL.
        Me.query += "(SELECT o.des_operario FROM Operarios AS o WHERE c.fk_id_operario = o.id_operario) AS ""des_operario"" "
        ' The comma-separated FROM list together with the equality tests below acts as a chain of
        ' inner joins.
        Me.query += "FROM clientes c, "
        Me.query += "clientes_zonas AS cz, "
        Me.query += "clientes_tipos AS ct, "
        Me.query += "clientes_tipos_contribuyentes_muni AS ctcm, "
        Me.query += "provincias AS prov, "
        Me.query += "transportes AS t, "
        Me.query += "condiciones_venta AS cv, "
        Me.query += "tipos_documentos AS td, "
        Me.query += "tipos_iva AS ti "
        ' Each condition ties one foreign key of the client to its lookup table. Removing one
        ' would multiply the result by every row of that table.
        Me.query += "WHERE c.fk_id_tipo_documento = td.id_tipo_documento "
        Me.query += "AND c.fk_id_tipo_iva = ti.id_tipo_iva "
        Me.query += "AND c.fk_id_transporte = t.id_transporte "
        Me.query += "AND c.fk_id_provincia = prov.id_provincia "
        Me.query += "AND c.fk_id_cliente_zona = cz.id_cliente_zona "
        Me.query += "AND c.fk_id_cliente_tipo = ct.id_cliente_tipo "
        Me.query += "AND c.fk_id_condicion_venta = cv.id_condicion_venta "
        Me.query += "AND c.fk_id_cliente_tipo_contribuyente_muni = ctcm.id_cliente_tipo_contribuyente_muni "
        ' The id is a Long parameter, so it is concatenated directly without quoting.
        Me.query += "AND c.id_cliente = " & idCliente & " "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        ' The connection is closed before the fields are read, and every read below goes through
        ' the same conPostgreSQL object.
        mdlClasesSistema.conPostgreSQL.closeConection()

        ' Text-like columns pass through obtenerValorNoNulo, and columns the code treats as
        ' numbers pass through obtenerNumeroNoNulo.
        Me.v_id_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_cliente"))
        Me.v_doc_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("doc_cliente"))
        Me.v_horario_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("horario_cliente"))
        Me.v_nom_fan_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("nom_fan_cliente"))
        Me.v_raz_soc_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("raz_soc_cliente"))
        Me.v_calle_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("calle_cliente"))
        Me.v_nro_casa_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("nro_casa_cliente"))
        Me.v_piso_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("piso_cliente"))
        Me.v_dpto_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dpto_cliente"))
        Me.v_barrio_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("barrio_cliente"))
        Me.v_mail1_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("mail1_cliente"))
        Me.v_requiere_cuit = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("requiere_cuit"))
        Me.v_mail2_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("mail2_cliente"))
        Me.v_cp_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cp_cliente"))
        ' The flags are stored in whatever text form the connection layer returns. That text is
        ' later given to CBool when saving.
        Me.v_es_activo = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("es_activo"))
        Me.v_es_mipymes = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("es_mipymes"))
        Me.v_loc_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("loc_Cliente"))
        Me.v_cel_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cel_cliente"))
        Me.v_fax_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fax_cliente"))
        Me.v_ib_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("ib_cliente"))
        Me.v_fec_ing_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fec_ing_cliente"))
        Me.v_tel_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("tel_cliente"))
        Me.v_cont_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("cont_cliente"))
        Me.v_fk_id_cliente_zona = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_cliente_zona"))
        Me.v_des_cliente_zona = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_cliente_zona"))
        Me.v_fk_id_cliente_tipo = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_cliente_tipo"))
        Me.v_des_cliente_tipo = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_cliente_tipo"))
        Me.v_web_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("web_cliente"))
        Me.v_fec_vencimiento = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fec_vencimiento"))
        Me.v_codigo_verificador_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("codigo_verificador_cliente"))
        Me.v_obs_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("obs_cliente"))
        Me.v_fk_id_tipo_iva = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_tipo_iva"))
        Me.v_des_tipo_iva = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_tipo_iva"))
        Me.v_letra_comprobante_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("letra_comprobante_venta"))
        Me.v_fk_id_tipo_documento = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_tipo_documento"))
        Me.v_des_tipo_documento = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_tipo_documento"))
        ' Percentages, limits and credit days use obtenerNumeroNoNulo, while most foreign ids use
        ' obtenerValorNoNulo. fk_id_operario and fk_id_tipo_comprobante_venta are the exceptions
        ' and use the numeric helper.
        Me.v_porcentaje_descuento = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_descuento"))
        Me.v_porcentaje_descuento_items = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_descuento_items"))
        Me.v_pais_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("pais_cliente"))
        Me.v_fk_id_condicion_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_condicion_venta"))
        Me.v_des_condicion_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_condicion_venta"))
        Me.v_fk_id_operario = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_operario"))
        Me.v_porcentaje_comision_recibos = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_comision_recibos"))
        Me.v_porcentaje_comision_ventas = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_comision_ventas"))
        Me.v_dias_condicion_venta = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dias_condicion_venta"))
        Me.v_limite_credito = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("limite_credito"))
        Me.v_red_social_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("red_social_cliente"))
        Me.v_fec_nac_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fec_nac_cliente"))
        Me.v_fk_id_cliente_tipo_contribuyente_muni = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_cliente_tipo_contribuyente_muni"))
        Me.v_des_cliente_tipo_contribuyente_muni = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_cliente_tipo_contribuyente_muni"))
        Me.v_porc_alicuota_percepcion = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porc_alicuota_percepcion"))
        Me.v_porc_alicuota_retencion = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porc_alicuota_retencion"))
        Me.v_porcentaje_descuento_valor_declarado_rv = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_descuento_valor_declarado_rv"))
        Me.v_porc_ganancia_cliente = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porc_ganancia_cliente"))
        Me.v_fk_id_transporte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_transporte"))
        Me.v_fk_id_lista_precio = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_lista_precio"))
        Me.v_primer_control_dias_credito = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("primer_control_dias_credito"))
        Me.v_segundo_control_dias_credito = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("segundo_control_dias_credito"))
        ' des_operario is the alias given to the subquery column above.
        Me.v_des_operario = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_operario"))
        Me.v_orden_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("orden_cliente"))
        Me.v_clave_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("clave_cliente"))
        Me.v_fk_id_tipo_comprobante_venta = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_tipo_comprobante_venta"))
        Me.v_fec_caducidad_desc_gral = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fec_caducidad_desc_gral"))
        Me.v_bloquear_fac = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("bloquear_fac"))
        Me.v_motivo_bloqueo_fac = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("motivo_bloqueo_fac"))
        Me.v_no_inlcuir_reportes_deudas = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("no_inlcuir_reportes_deudas"))
        Me.v_des_provincia = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_provincia"))
        Me.v_fk_id_provincia = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_provincia"))
        Me.v_dir_transporte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("dir_transporte"))
        Me.v_des_transporte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("des_transporte"))
        Me.v_loc_transporte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("loc_transporte"))
        Me.v_tel_transporte = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("tel_transporte"))

    End Sub

    ''' <summary>
    ''' Reads only the discount-expiry date for the given id. It returns "" when no client row
    ''' matches, and otherwise returns the helper's result trimmed.
    ''' </summary>
    Public Function getFechaCaducidadDescuentoGeneral(ByVal IDCliente As Long) As String
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "SELECT  "
        Me.query += "fec_caducidad_desc_gral "
        Me.query += "FROM clientes "
        Me.query += "WHERE id_cliente = " & IDCliente & " "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        ' estaVacio is checked before reading, so a missing client gives "" instead of a field
        ' read on an empty result.
        If Not mdlClasesSistema.conPostgreSQL.estaVacio() Then
            getFechaCaducidadDescuentoGeneral = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fec_caducidad_desc_gral")).ToString.Trim
        Else
            getFechaCaducidadDescuentoGeneral = ""
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reports whether any client already has exactly this razón social and this telephone. Both
    ''' must match, so the same name with another phone is not a repeat. On a repeat it also sets
    ''' MensajedeError.
    ''' </summary>
    Public Function esClienteRepetido(ByVal raz_soc_cliente As String, ByVal tel_cliente As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM clientes "
        ' Both values are compared as given. Callers should pass them trimmed, as the setters
        ' store them.
        Me.query += "WHERE (raz_soc_cliente = '" & sqlTexto(raz_soc_cliente) & "')"
        Me.query += "AND (tel_cliente = '" & sqlTexto(tel_cliente) & "')"
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            esClienteRepetido = False
        Else
            Me.MensajedeError = "Ya existe en el sistema un cliente con ese Nombre y Telefonó !!"
            esClienteRepetido = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same test as esClienteRepetido, but the client being edited is excluded by id so it does not
    ''' count as its own duplicate.
    ''' </summary>
    Public Function esClienteRepetidoActualizar(ByVal raz_soc_cliente As String, ByVal tel_cliente As String, ByVal id_cliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM clientes "
        Me.query += "WHERE ((raz_soc_cliente = '" & sqlTexto(raz_soc_cliente) & "')"
        Me.query += "AND (tel_cliente = '" & sqlTexto(tel_cliente) & "')) "
        ' Without this condition, saving an unchanged client would always report a repeat.
        Me.query += "AND (id_cliente <> " & id_cliente & ") "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            esClienteRepetidoActualizar = False
        Else
            Me.MensajedeError = "Ya existe en el sistema un cliente con ese Nombre y Telefonó !!"
            esClienteRepetidoActualizar = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reports whether any client already has this document number. The number must be given in the
    ''' stored, stripped form.
    ''' </summary>
    Public Function esDocumentoRepetido(ByVal doc As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM clientes "
        Me.query += "WHERE (doc_cliente = '" & sqlTexto(doc) & "')"
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            esDocumentoRepetido = False
        Else
            ' On a hit, the matching client's id is kept so the caller can read it through
            ' getid_cliente.
            v_id_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_cliente"))

            Me.MensajedeError = "El número de Documento / CUIT / CUIL / Etc., ya esta cargado !!"
            esDocumentoRepetido = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' The update variant excludes the client's own id, so keeping the same document while editing
    ''' passes.
    ''' </summary>
    Public Function esDocumentoRepetidoActualizar(ByVal doc As String, ByVal id_cliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM clientes "
        Me.query += "WHERE (doc_cliente = '" & sqlTexto(doc) & "') "
        Me.query += "AND (id_cliente <> " & id_cliente & ") "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            esDocumentoRepetidoActualizar = False
        Else
            Me.MensajedeError = "El número de Documento / CUIT / CUIL / Etc., ya esta cargado !!"
            esDocumentoRepetidoActualizar = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the general IVA rate of the client's tax type through the clientes-to-tipos_iva
    ''' join. There is no estaVacio check, so an unknown client or tax type depends on what getCampo
    ''' and obtenerNumeroNoNulo give for an empty result.
    ''' </summary>
    Public Function getTasa_General_IVA(ByVal id_cliente As Long) As Double
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "SELECT ti.tas_gen_iva "
        Me.query += "FROM clientes c, "
        Me.query += "tipos_iva as ti "
        Me.query += "WHERE c.fk_id_tipo_iva = ti.id_tipo_iva "
        Me.query += "AND c.id_cliente = " & id_cliente & " "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        ' The helper's result is returned as a Double.
        getTasa_General_IVA = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("tas_gen_iva"))
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same lookup as getTasa_General_IVA, but for the differential rate column.
    ''' </summary>
    Public Function getTasa_Diferencial_IVA(ByVal id_cliente As Long) As Double
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "SELECT ti.tas_dif_iva "
        Me.query += "FROM Clientes c, "
        Me.query += "tipos_iva as ti "
        Me.query += "WHERE c.fk_id_tipo_iva = ti.id_tipo_iva "
        Me.query += "AND c.id_cliente = " & id_cliente & " "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        getTasa_Diferencial_IVA = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("tas_dif_iva"))
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Returns the client's IVA type id as a Long, read directly from clientes with no join.
    ''' </summary>
    Public Function getSituacion_IVA(ByVal id_cliente As Long) As Long
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "SELECT c.fk_id_tipo_iva "
        Me.query += "FROM Clientes c "
        Me.query += "WHERE c.id_cliente = " & id_cliente & " "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)
        getSituacion_IVA = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_tipo_iva"))
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Checks that the client exists and, in the same query, loads the comprobante letter and the
    ''' receipt commission for later use. The join with tipos_iva means a client whose tax type has
    ''' no row is reported as not existing.
    ''' </summary>
    Public Function existeCliente(ByVal idCliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT "
        Me.query += "ti.letra_comprobante_venta, "
        Me.query += "c.porcentaje_comision_recibos "
        Me.query += "FROM Clientes AS c, "
        Me.query += "tipos_iva AS ti "
        ' id_cliente is unqualified here. It resolves to the clientes column only while tipos_iva
        ' has no column of that name.
        Me.query += "WHERE c.fk_id_tipo_iva = ti.id_tipo_iva "
        Me.query += "AND id_cliente = " & idCliente & " "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        ' When no row matches, the function returns False and sets the not-loaded message.
        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeCliente = False
            Me.MensajedeError = "El cliente no está cargado !!"
        Else
            ' Only these two fields are refreshed. The rest of the instance keeps its earlier
            ' values.
            Me.v_porcentaje_comision_recibos = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_comision_recibos"))
            Me.v_letra_comprobante_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("letra_comprobante_venta"))
            existeCliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when at least one client points at the given municipal contributor type. Only emptiness
    ''' is tested, so the row count does not matter.
    ''' </summary>
    Public Function existeTipoContribuyenteMuniZona_en_Cliente(ByVal idClienteTipoContribuyenteMuni As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_cliente_tipo_contribuyente_muni = " & idClienteTipoContribuyenteMuni & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeTipoContribuyenteMuniZona_en_Cliente = False
        Else
            existeTipoContribuyenteMuniZona_en_Cliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any client uses the given zona id.
    ''' </summary>
    Public Function existeZona_en_Cliente(ByVal idClienteZona As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_cliente_zona = " & idClienteZona & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeZona_en_Cliente = False
        Else
            existeZona_en_Cliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any client uses the given client tipo id.
    ''' </summary>
    Public Function existeTipo_en_Cliente(ByVal idClienteTipo As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_cliente_tipo = " & idClienteTipo & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeTipo_en_Cliente = False
        Else
            existeTipo_en_Cliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any client uses the given tipo de documento id.
    ''' </summary>
    Public Function existeTipoDocumento_en_Cliente(ByVal idTipoDocumento As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_tipo_documento = " & idTipoDocumento & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeTipoDocumento_en_Cliente = False
        Else
            existeTipoDocumento_en_Cliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on razón social. On a hit, a matching client's id is stored in
    ''' v_id_cliente. On a miss, the not-loaded message is set.
    ''' </summary>
    Public Function existeClientePorRazSoc(ByVal strRazSoc As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (raz_soc_cliente = '" & sqlTexto(strRazSoc) & "') "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeClientePorRazSoc = False
            Me.MensajedeError = "El Cliente no está cargado !!"
        Else
            existeClientePorRazSoc = True
            ' This goes through obtenerNumeroNoNulo, unlike the text helper used for the same
            ' field in getCliente.
            Me.v_id_cliente = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_cliente"))
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any client uses the given price list id.
    ''' </summary>
    Public Function existeListaPrecio_en_Cliente(ByVal idLP As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_lista_precio = " & idLP & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeListaPrecio_en_Cliente = False
        Else
            existeListaPrecio_en_Cliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any client uses the given condición de venta id.
    ''' </summary>
    Public Function existeCondicionVenta_en_Cliente(ByVal idCV As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_condicion_venta = " & idCV & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeCondicionVenta_en_Cliente = False
        Else
            existeCondicionVenta_en_Cliente = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes the client row by id and returns what eliminacion reports. No other table is touched
    ''' here.
    ''' </summary>
    Public Function eliminarCliente(ByVal idCliente As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "DELETE "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (id_cliente = " & idCliente & ") "

        ' The result depends entirely on eliminacion. No existence check runs first.
        eliminarCliente = mdlClasesSistema.conPostgreSQL.eliminacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' True when any client is linked to the given transporte id.
    ''' </summary>
    Public Function existeTransporte_en_Clientes(ByVal idT As Long) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")
        Me.query = "SELECT * "
        Me.query += "FROM Clientes "
        Me.query += "WHERE (fk_id_transporte = " & idT & ") "

        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        If mdlClasesSistema.conPostgreSQL.estaVacio() Then
            existeTransporte_en_Clientes = False
        Else
            existeTransporte_en_Clientes = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Prefixes both names with the given text and a space using SQL concatenation. For example,
    ''' strNro "15" turns "Ferretería Sur" into "15 Ferretería Sur". Each call adds another prefix,
    ''' so calling twice gives "15 15 Ferretería Sur".
    ''' </summary>
    Public Function actualizarClienteTALSATIX(ByVal idCliente As Long, ByVal strNro As String) As Boolean

        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        ' The literal ends with a space inside the quotes, which becomes the separator before the
        ' existing value.
        Me.query += "SET raz_soc_cliente = '" & sqlTexto(strNro) & " ' || raz_soc_cliente, "
        Me.query += "nom_fan_cliente = '" & sqlTexto(strNro) & " ' || nom_fan_cliente "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"

        actualizarClienteTALSATIX = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        mdlClasesSistema.conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Sets mail1 on the client row and then on the client's default address row in
    ''' clientes_domicilios. The returned value reflects only the first update.
    ''' </summary>
    Public Function actualizarMail1(ByVal idCliente As Long, ByVal strMail As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "SET mail1_cliente = '" & sqlTexto(strMail) & "' "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"

        actualizarMail1 = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)

        ' The second statement is built before the check below, but it only runs if the first
        ' update succeeded.
        Me.query = "UPDATE clientes_domicilios "
        Me.query += "SET mail1_cliente = '" & sqlTexto(strMail) & "' "
        Me.query += "WHERE fk_id_cliente = " & idCliente & " "
        Me.query += "AND predeterminado = True "

        ' The outcome of the clientes_domicilios update is ignored. A client without a default
        ' address row still returns True.
        If actualizarMail1 Then
            mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)
        End If

        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Unlike actualizarMail1, only the clientes row is changed. No address row is updated.
    ''' </summary>
    Public Function actualizarMail2(ByVal idCliente As Long, ByVal strMail As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "UPDATE clientes "
        Me.query += "SET mail2_cliente = '" & sqlTexto(strMail) & "' "
        Me.query += "WHERE (id_cliente = " & idCliente & ")"

        actualizarMail2 = mdlClasesSistema.conPostgreSQL.actualizacion(Me.query)

        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Login check. It succeeds only when one active client matches both the document and the key
    ''' exactly. On success it loads the id, name, sales condition and three pricing percentages
    ''' into this instance. On failure it sets the login message.
    ''' </summary>
    Public Function validarLogueo(ByVal strDoc As String, ByVal strContrasena As String) As Boolean
        mdlClasesSistema.conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        mdlClasesSistema.conPostgreSQL.openConection("")

        Me.query = "SELECT c.id_cliente, "
        Me.query += "c.doc_cliente, "
        Me.query += "c.fk_id_condicion_venta, "
        Me.query += "c.raz_soc_cliente, "
        Me.query += "c.porcentaje_descuento, "
        Me.query += "c.porcentaje_descuento_items, "
        Me.query += "c.porc_ganancia_cliente "
        Me.query += "FROM Clientes AS c "
        ' The document is compared as passed, so it must match the stripped form produced by
        ' setdoc_cliente.
        Me.query += "WHERE (c.doc_cliente = '" & sqlTexto(strDoc) & "') "
        ' The key is compared untrimmed, while the stored key was trimmed on save, so extra spaces
        ' in the input make the match fail.
        Me.query += "AND (c.clave_cliente = '" & sqlTexto(strContrasena) & "') "
        ' Inactive clients are rejected even with the right document and key.
        Me.query += "AND (c.es_activo = True) "
        mdlClasesSistema.conPostgreSQL.consultas(Me.query)

        ' estaVacio is used here without parentheses, which VB allows for a parameterless call.
        If mdlClasesSistema.conPostgreSQL.estaVacio Then
            Me.MensajedeError = "Incorrecto!!. Verifique el Número de CUIT y Contraseña."
            validarLogueo = False
        Else
            ' Only these fields are refreshed on success. Descriptions and other fields keep their
            ' earlier values until getCliente runs.
            Me.v_id_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("id_cliente"))
            Me.v_doc_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("doc_cliente"))
            Me.v_raz_soc_cliente = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("raz_soc_cliente"))
            Me.v_fk_id_condicion_venta = util.obtenerValorNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("fk_id_condicion_venta"))
            Me.v_porcentaje_descuento = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_descuento"))
            Me.v_porcentaje_descuento_items = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porcentaje_descuento_items"))
            Me.v_porc_ganancia_cliente = util.obtenerNumeroNoNulo(mdlClasesSistema.conPostgreSQL.getCampo("porc_ganancia_cliente"))
            validarLogueo = True
        End If
        mdlClasesSistema.conPostgreSQL.closeConection()
    End Function

End Class
