' Holds one supplier record as string fields and moves it to and from the PostgreSQL proveedores
' table by building SQL text. A caller fills the fields with nuevoProveedor and the set methods,
' or loads them with getProveedor, then calls guardarProveedor, guardarProveedorConID or
' actualizarProveedor. Those three convert the strings to booleans, doubles and longs only while
' they build the statement. Every database method assigns a new clsConectarPostgreSQL to
' conPostgreSQL, opens it, runs one statement and closes it. The duplicate and existence checks
' record a Spanish message in MensajedeError, which the caller reads with getMensajedeError and
' resets with limpiarMensajedeError.
Imports ClasesConexionGestionIntegral
Imports System.Globalization

''' <summary>
''' Clase de proveedores para el manejo de proveedores.
''' </summary>
Public Class clsProveedor
    ''' <summary>
    ''' Helper whose obtenerValorNoNulo and obtenerNumeroNoNulo wrap every value read back from a
    ''' query result before it is stored in a field.
    ''' </summary>
    Dim util As New clsUtilidades
    ''' <summary>
    ''' Only the reporting branch of the duplicate and existence checks sets this, and no method
    ''' clears it except limpiarMensajedeError. A caller that reads the message after a check should
    ''' clear it first, or it may see a message left by an earlier check.
    ''' </summary>
    Dim MensajedeError As String
    ''' <summary>
    ''' Scratch buffer for the SQL text. Each database method starts it with = before appending, so
    ''' no text carries over from a previous call.
    ''' </summary>
    Dim query As String
    ''' <summary>
    ''' Every field is a String, including flags, percentages and foreign keys. The typed conversion
    ''' with CBool, CDbl or CLng happens only when an INSERT or UPDATE is assembled, so a value that
    ''' cannot be converted fails at save time, not in its setter.
    ''' </summary>
    Dim v_cuit_proveedor As String
    Dim v_nom_fan_proveedor As String
    Dim v_raz_soc_proveedor As String
    Dim v_calle_proveedor As String
    Dim v_nro_casa_proveedor As String
    Dim v_piso_proveedor As String
    Dim v_dpto_proveedor As String
    Dim v_barrio_proveedor As String
    Dim v_mail1_proveedor As String
    Dim v_mail2_proveedor As String
    Dim v_cp_proveedor As String
    Dim v_loc_proveedor As String
    Dim v_prov_proveedor As String
    Dim v_cel_proveedor As String
    Dim v_ib_proveedor As String
    Dim v_fec_ing_proveedor As String
    ''' <summary>
    ''' Filled by setid_proveedor, getProveedor, existeProveedorPorRazSoc and esDocumentoRepetido.
    ''' The save and update methods never read it; they take the id as a parameter instead.
    ''' </summary>
    Dim v_id_proveedor As String
    Dim v_tel_proveedor As String
    Dim v_fax_proveedor As String
    Dim v_cont1_proveedor As String
    Dim v_cont2_proveedor As String
    Dim v_web_proveedor As String
    Dim v_obs_proveedor As String
    Dim v_es_activo As String
    Dim v_incluir_en_reportes_de_deudas As String
    Dim v_porcentaje_descuento_pago_termino As String
    Dim v_porc_bon_1_proveedor As String
    Dim v_porc_bon_2_proveedor As String
    Dim v_porc_bon_3_proveedor As String
    Dim v_porc_bon_4_proveedor As String
    Dim v_porc_bon_total_escalonado_proveedor As String
    Dim v_fk_id_tipo_iva As String
    ''' <summary>
    ''' Description fields like this one, and the days, IVA discrimination and retention values
    ''' nearby, have no setter. Only getProveedor writes them, from the joined tables, so they stay
    ''' Nothing until it runs.
    ''' </summary>
    Dim v_des_tipo_iva As String
    Dim v_discrimina_iva As String
    Dim v_fk_id_tipo_documento As String
    Dim v_des_tipo_documento As String
    Dim v_fk_id_condicion_compra As String
    Dim v_des_condicion_compra As String
    Dim v_dias_condicion_compra As String
    Dim v_genera_retencion_ganancia As String
    Dim v_fk_id_retencion_ganancia_alicuota As String
    Dim v_porc_insc_retencion_ganancia_alicuota As String
    Dim v_imp_minimo_retencion_ganancia_alicuota As String
    Dim v_fk_id_plan_de_cuenta As String
    Dim v_fk_id_transporte As String
    Dim v_des_transporte As String
    Dim v_fk_id_proveedor_viajante As String
    Dim v_des_proveedor_viajante As String
    Dim v_fk_id_tipo_comprobante_compra As String
    Dim v_fk_id_cuenta_imputacion_item_compra As String
    Dim v_des_cuenta_imputacion_item_compra As String
    Dim v_incluir_deuda_en_situacion As String

    ''' <summary>
    ''' Bank transfer data. The setters and getProveedor both trim it, and guardarProveedorConID
    ''' leaves these three columns out of its INSERT.
    ''' </summary>
    Dim v_cbu_proveedor As String
    Dim v_cbu_tit_proveedor As String
    Dim v_cbu_doc_proveedor As String

    ''' <summary>
    ''' Escapes text for a single-quoted SQL literal by doubling each apostrophe, so it's becomes
    ''' it''s and the literal does not end early. Nothing becomes an empty string, which also keeps
    ''' an unset field from raising inside Replace.
    ''' </summary>
    Private Function sqlTexto(valor As String) As String
        If valor Is Nothing Then Return ""
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Resets the editable fields before a new supplier is entered. Most become empty strings,
    ''' which CBool, CDbl and CLng reject at save time. Every flag, percentage and foreign key
    ''' except incluir_deuda_en_situacion and fk_id_tipo_comprobante_compra must therefore be set
    ''' before guardarProveedor. v_id_proveedor and the description fields are not reset.
    ''' </summary>
    Public Sub nuevoProveedor()

        v_cbu_proveedor = ""
        v_cbu_tit_proveedor = ""
        v_cbu_doc_proveedor = ""

        ' The text True lets CBool yield True when the flag is saved without an explicit set.
        v_incluir_deuda_en_situacion = "True"
        v_fk_id_proveedor_viajante = ""
        ' Zero, not empty, so CLng accepts this key if it is never set.
        v_fk_id_tipo_comprobante_compra = "0"
        v_fk_id_plan_de_cuenta = ""
        v_genera_retencion_ganancia = ""
        v_fk_id_retencion_ganancia_alicuota = ""
        v_porcentaje_descuento_pago_termino = ""
        v_es_activo = ""
        v_incluir_en_reportes_de_deudas = ""
        v_fk_id_tipo_documento = ""
        v_fk_id_transporte = ""
        v_cuit_proveedor = ""
        v_nom_fan_proveedor = ""
        v_raz_soc_proveedor = ""
        v_calle_proveedor = ""
        v_nro_casa_proveedor = ""
        v_piso_proveedor = ""
        v_dpto_proveedor = ""
        v_barrio_proveedor = ""
        v_mail1_proveedor = ""
        v_mail2_proveedor = ""
        v_cp_proveedor = ""
        v_loc_proveedor = ""
        v_fax_proveedor = ""
        v_prov_proveedor = ""
        v_cel_proveedor = ""
        v_ib_proveedor = ""
        v_fec_ing_proveedor = ""
        v_tel_proveedor = ""
        v_fk_id_tipo_iva = ""
        v_cont1_proveedor = ""
        v_cont2_proveedor = ""
        v_obs_proveedor = ""
        v_web_proveedor = ""
        v_fk_id_condicion_compra = ""
        v_porc_bon_1_proveedor = ""
        v_porc_bon_2_proveedor = ""
        v_porc_bon_3_proveedor = ""
        v_porc_bon_4_proveedor = ""
        v_porc_bon_total_escalonado_proveedor = ""
        v_fk_id_cuenta_imputacion_item_compra = ""
    End Sub

    ''' <summary>
    ''' Inserts the current field values as a new row; id_proveedor is not in the column list, so
    ''' the database supplies it. Returns whatever insercion reports.
    ''' </summary>
    Public Function guardarProveedor() As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        ' The connection is opened before Try, so if opening raises, the Finally block below does
        ' not run.
        conPostgreSQL.openConection("")
        ' Finally closes the connection even when a CBool, CDbl or CLng below raises for an empty
        ' or non-numeric field; the exception still reaches the caller.
        Try

        ' The column list and the VALUES list are matched by position. Adding, removing or moving
        ' a column here needs the same change in the values below, or values land in the wrong
        ' columns.
        query = "INSERT INTO proveedores "
        query &= "(cuit_proveedor, "
        query &= "nom_fan_proveedor, "
        query &= "raz_soc_proveedor, "
        query &= "calle_proveedor, "
        query &= "nro_casa_proveedor, "
        query &= "piso_proveedor, "
        query &= "dpto_proveedor, "
        query &= "barrio_proveedor, "
        query &= "mail1_proveedor, "
        query &= "mail2_proveedor, "
        query &= "cbu_proveedor, "
        query &= "cbu_tit_proveedor, "
        query &= "cbu_doc_proveedor, "
        query &= "cp_proveedor, "
        query &= "loc_proveedor, "
        query &= "prov_proveedor, "
        query &= "cel_proveedor, "
        query &= "fax_proveedor, "
        query &= "ib_proveedor, "
        query &= "fec_ing_proveedor, "
        query &= "tel_proveedor, "
        query &= "cont1_proveedor, "
        query &= "cont2_proveedor, "
        query &= "web_proveedor, "
        query &= "obs_proveedor, "
        query &= "es_activo, "
        query &= "incluir_en_reportes_de_deudas, "
        query &= "incluir_deuda_en_situacion, "
        query &= "genera_retencion_ganancia, "
        query &= "porcentaje_descuento_pago_termino, "
        query &= "porc_bon_1_proveedor, "
        query &= "porc_bon_2_proveedor, "
        query &= "porc_bon_3_proveedor, "
        query &= "porc_bon_4_proveedor, "
        query &= "porc_bon_total_escalonado_proveedor, "
        query &= "fk_id_tipo_comprobante_compra, "
        query &= "fk_id_transporte, "
        query &= "fk_id_plan_de_cuenta, "
        query &= "fk_id_tipo_documento, "
        query &= "fk_id_condicion_compra, "
        query &= "fk_id_retencion_ganancia_alicuota, "
        query &= "fk_id_proveedor_viajante, "
        query &= "fk_id_cuenta_imputacion_item_compra, "
        query &= "fk_id_tipo_iva) "

        ' Text columns are quoted after sqlTexto escapes them. Flags, percentages and keys further
        ' down are written unquoted.
        query &= "VALUES ('" & sqlTexto(v_cuit_proveedor) & "', "
        query &= "'" & sqlTexto(v_nom_fan_proveedor) & "', "
        query &= "'" & sqlTexto(v_raz_soc_proveedor) & "', "
        query &= "'" & sqlTexto(v_calle_proveedor) & "', "
        query &= "'" & sqlTexto(v_nro_casa_proveedor) & "', "
        query &= "'" & sqlTexto(v_piso_proveedor) & "', "
        query &= "'" & sqlTexto(v_dpto_proveedor) & "', "
        query &= "'" & sqlTexto(v_barrio_proveedor) & "', "
        query &= "'" & sqlTexto(v_mail1_proveedor) & "', "
        query &= "'" & sqlTexto(v_mail2_proveedor) & "', "
        query &= "'" & sqlTexto(v_cbu_proveedor) & "', "
        query &= "'" & sqlTexto(v_cbu_tit_proveedor) & "', "
        query &= "'" & sqlTexto(v_cbu_doc_proveedor) & "', "
        query &= "'" & sqlTexto(v_cp_proveedor) & "', "
        query &= "'" & sqlTexto(v_loc_proveedor) & "', "
        query &= "'" & sqlTexto(v_prov_proveedor) & "', "
        query &= "'" & sqlTexto(v_cel_proveedor) & "', "
        query &= "'" & sqlTexto(v_fax_proveedor) & "', "
        query &= "'" & sqlTexto(v_ib_proveedor) & "', "
        query &= "'" & sqlTexto(v_fec_ing_proveedor) & "', "
        query &= "'" & sqlTexto(v_tel_proveedor) & "', "
        query &= "'" & sqlTexto(v_cont1_proveedor) & "', "
        query &= "'" & sqlTexto(v_cont2_proveedor) & "', "
        query &= "'" & sqlTexto(v_web_proveedor) & "', "
        query &= "'" & sqlTexto(v_obs_proveedor) & "', "
        ' Concatenating a Boolean gives True or False, which PostgreSQL reads as boolean literals
        ' regardless of case. CBool accepts True/False text or a number, so an empty flag raises
        ' InvalidCastException here.
        query &= "" & CBool(v_es_activo) & ", "
        query &= "" & CBool(v_incluir_en_reportes_de_deudas) & ", "
        query &= "" & CBool(v_incluir_deuda_en_situacion) & ", "
        query &= "" & CBool(v_genera_retencion_ganancia) & ", "
        ' CDbl parses with the current culture and the InvariantCulture ToString writes a period.
        ' Under a comma-decimal culture an entry of 12,5 becomes 12.5 in the SQL; a comma there
        ' would split one value into two and break the column count.
        query &= "" & CDbl(v_porcentaje_descuento_pago_termino).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_1_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_2_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_3_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_4_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_total_escalonado_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        ' Each key goes through CLng, which raises on empty or non-numeric text, so every key must
        ' hold numeric text before saving.
        query &= "" & CLng(v_fk_id_tipo_comprobante_compra) & ", "
        query &= "" & CLng(v_fk_id_transporte) & ", "
        query &= "" & CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= "" & CLng(v_fk_id_tipo_documento) & ", "
        query &= "" & CLng(v_fk_id_condicion_compra) & ", "
        query &= "" & CLng(v_fk_id_retencion_ganancia_alicuota) & ", "
        query &= "" & CLng(v_fk_id_proveedor_viajante) & ", "
        query &= "" & CLng(v_fk_id_cuenta_imputacion_item_compra) & ", "
        query &= "" & CLng(v_fk_id_tipo_iva) & ") "

        ' Assigning to the function name sets the return value; the Finally block still runs
        ' afterward.
        guardarProveedor = conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Same insert as guardarProveedor but with a caller-chosen id_proveedor; nothing here checks
    ''' that the id is free. It writes neither incluir_deuda_en_situacion nor the three cbu columns,
    ''' so whatever those fields hold is not saved by this method.
    ''' </summary>
    Public Function guardarProveedorConID(IDProv As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        Try

        query = "INSERT INTO proveedores "
        query &= "(id_proveedor, "
        query &= "cuit_proveedor, "
        query &= "nom_fan_proveedor, "
        query &= "raz_soc_proveedor, "
        query &= "calle_proveedor, "
        query &= "nro_casa_proveedor, "
        query &= "piso_proveedor, "
        query &= "dpto_proveedor, "
        query &= "barrio_proveedor, "
        query &= "mail1_proveedor, "
        query &= "mail2_proveedor, "
        query &= "cp_proveedor, "
        query &= "loc_proveedor, "
        query &= "prov_proveedor, "
        query &= "cel_proveedor, "
        query &= "fax_proveedor, "
        query &= "ib_proveedor, "
        query &= "fec_ing_proveedor, "
        query &= "tel_proveedor, "
        query &= "cont1_proveedor, "
        query &= "cont2_proveedor, "
        query &= "web_proveedor, "
        query &= "obs_proveedor, "
        query &= "es_activo, "
        query &= "incluir_en_reportes_de_deudas, "
        query &= "genera_retencion_ganancia, "
        query &= "porcentaje_descuento_pago_termino, "
        query &= "porc_bon_1_proveedor, "
        query &= "porc_bon_2_proveedor, "
        query &= "porc_bon_3_proveedor, "
        query &= "porc_bon_4_proveedor, "
        query &= "porc_bon_total_escalonado_proveedor, "
        query &= "fk_id_tipo_comprobante_compra, "
        query &= "fk_id_transporte, "
        query &= "fk_id_plan_de_cuenta, "
        query &= "fk_id_tipo_documento, "
        query &= "fk_id_condicion_compra, "
        query &= "fk_id_retencion_ganancia_alicuota, "
        query &= "fk_id_proveedor_viajante, "
        query &= "fk_id_cuenta_imputacion_item_compra, "
        query &= "fk_id_tipo_iva) "

        ' The id comes from a Long parameter, so it is written as plain digits without quotes.
        query &= "VALUES (" & CStr(IDProv) & ", "
        query &= "'" & sqlTexto(v_cuit_proveedor) & "', "
        query &= "'" & sqlTexto(v_nom_fan_proveedor) & "', "
        query &= "'" & sqlTexto(v_raz_soc_proveedor) & "', "
        query &= "'" & sqlTexto(v_calle_proveedor) & "', "
        query &= "'" & sqlTexto(v_nro_casa_proveedor) & "', "
        query &= "'" & sqlTexto(v_piso_proveedor) & "', "
        query &= "'" & sqlTexto(v_dpto_proveedor) & "', "
        query &= "'" & sqlTexto(v_barrio_proveedor) & "', "
        query &= "'" & sqlTexto(v_mail1_proveedor) & "', "
        query &= "'" & sqlTexto(v_mail2_proveedor) & "', "
        query &= "'" & sqlTexto(v_cp_proveedor) & "', "
        query &= "'" & sqlTexto(v_loc_proveedor) & "', "
        query &= "'" & sqlTexto(v_prov_proveedor) & "', "
        query &= "'" & sqlTexto(v_cel_proveedor) & "', "
        query &= "'" & sqlTexto(v_fax_proveedor) & "', "
        query &= "'" & sqlTexto(v_ib_proveedor) & "', "
        query &= "'" & sqlTexto(v_fec_ing_proveedor) & "', "
        query &= "'" & sqlTexto(v_tel_proveedor) & "', "
        query &= "'" & sqlTexto(v_cont1_proveedor) & "', "
        query &= "'" & sqlTexto(v_cont2_proveedor) & "', "
        query &= "'" & sqlTexto(v_web_proveedor) & "', "
        query &= "'" & sqlTexto(v_obs_proveedor) & "', "
        ' Three flags here, against four in guardarProveedor, because incluir_deuda_en_situacion
        ' is not in this column list. The positions must still line up with the columns above.
        query &= "" & CBool(v_es_activo) & ", "
        query &= "" & CBool(v_incluir_en_reportes_de_deudas) & ", "
        query &= "" & CBool(v_genera_retencion_ganancia) & ", "
        query &= "" & CDbl(v_porcentaje_descuento_pago_termino).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_1_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_2_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_3_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_4_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CDbl(v_porc_bon_total_escalonado_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "" & CLng(v_fk_id_tipo_comprobante_compra) & ", "
        query &= "" & CLng(v_fk_id_transporte) & ", "
        query &= "" & CLng(v_fk_id_plan_de_cuenta) & ", "
        query &= "" & CLng(v_fk_id_tipo_documento) & ", "
        query &= "" & CLng(v_fk_id_condicion_compra) & ", "
        query &= "" & CLng(v_fk_id_retencion_ganancia_alicuota) & ", "
        query &= "" & CLng(v_fk_id_proveedor_viajante) & ", "
        query &= "" & CLng(v_fk_id_cuenta_imputacion_item_compra) & ", "
        query &= "" & CLng(v_fk_id_tipo_iva) & ") "

        guardarProveedorConID = conPostgreSQL.insercion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try
    End Function

    ''' <summary>
    ''' Returns the last message set by a check, or Nothing if no check has set one on this
    ''' instance.
    ''' </summary>
    Public Function getMensajedeError() As String
        Return MensajedeError
    End Function

    ''' <summary>
    ''' After this call, getMensajedeError reflects only checks run later.
    ''' </summary>
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Must hold numeric text by save time, since both inserts and the update pass it through CLng.
    ''' getfk_id_cuenta_imputacion_item_compra also converts it to Long on read.
    ''' </summary>
    Public Sub setfk_id_cuenta_imputacion_item_compra(fk_id_cuenta_imputacion_item_compra As String)
        v_fk_id_cuenta_imputacion_item_compra = fk_id_cuenta_imputacion_item_compra
    End Sub

    Public Sub setid_proveedor(id_proveedor As String)
        v_id_proveedor = id_proveedor
    End Sub

    ''' <summary>
    ''' Removes hyphens and periods, so 20-12345678-9 is stored as 20123456789. A Nothing argument
    ''' raises. esDocumentoRepetido compares its argument directly with the stored column, so
    ''' callers should strip that argument the same way.
    ''' </summary>
    Public Sub setcuit_proveedor(cuit_proveedor As String)
        v_cuit_proveedor = cuit_proveedor.Replace("-", "").Replace(".", "")
    End Sub

    Public Sub setfk_id_retencion_ganancia_alicuota(fk_id_retencion_ganancia_alicuota As String)
        v_fk_id_retencion_ganancia_alicuota = fk_id_retencion_ganancia_alicuota
    End Sub

    Public Sub setfk_id_proveedor_viajante(fk_id_proveedor_viajante As String)
        v_fk_id_proveedor_viajante = fk_id_proveedor_viajante
    End Sub

    ''' <summary>
    ''' Takes the flag as text. Any value CBool accepts, such as True, False or a number, works when
    ''' the record is saved.
    ''' </summary>
    Public Sub setincluir_deuda_en_situacion(incluir_deuda_en_situacion As String)
        v_incluir_deuda_en_situacion = incluir_deuda_en_situacion
    End Sub

    Public Sub setfk_id_plan_de_cuenta(fk_id_plan_de_cuenta As String)
        v_fk_id_plan_de_cuenta = fk_id_plan_de_cuenta
    End Sub

    Public Sub setfk_id_transporte(fk_id_transporte As String)
        v_fk_id_transporte = fk_id_transporte
    End Sub

    Public Sub setgenera_retencion_ganancia(genera_retencion_ganancia As String)
        v_genera_retencion_ganancia = genera_retencion_ganancia
    End Sub

    ''' <summary>
    ''' Kept exactly as typed. The conversion with the current culture happens at save or update, so
    ''' 5,5 and 5.5 are read differently depending on the culture.
    ''' </summary>
    Public Sub setporcentaje_descuento_pago_termino(porcentaje_descuento_pago_termino As String)
        v_porcentaje_descuento_pago_termino = porcentaje_descuento_pago_termino
    End Sub

    Public Sub setporc_bon_1_proveedor(porc_bon_1_proveedor As String)
        v_porc_bon_1_proveedor = porc_bon_1_proveedor
    End Sub

    Public Sub setporc_bon_2_proveedor(porc_bon_2_proveedor As String)
        v_porc_bon_2_proveedor = porc_bon_2_proveedor
    End Sub

    Public Sub setporc_bon_3_proveedor(porc_bon_3_proveedor As String)
        v_porc_bon_3_proveedor = porc_bon_3_proveedor
    End Sub

    Public Sub setporc_bon_4_proveedor(porc_bon_4_proveedor As String)
        v_porc_bon_4_proveedor = porc_bon_4_proveedor
    End Sub

    Public Sub setporc_bon_total_escalonado_proveedor(porc_bon_total_escalonado_proveedor As String)
        v_porc_bon_total_escalonado_proveedor = porc_bon_total_escalonado_proveedor
    End Sub

    Public Sub setnom_fan_proveedor(nom_fan_proveedor As String)
        v_nom_fan_proveedor = nom_fan_proveedor
    End Sub

    Public Sub setraz_soc_proveedor(raz_soc_proveedor As String)
        v_raz_soc_proveedor = raz_soc_proveedor
    End Sub

    Public Sub setcalle_proveedor(calle_proveedor As String)
        v_calle_proveedor = calle_proveedor
    End Sub

    ''' <summary>
    ''' Stored as text and converted by CBool only on save or update; an empty or unrecognised value
    ''' raises at that point.
    ''' </summary>
    Public Sub setes_activo(es_activo As String)
        v_es_activo = es_activo
    End Sub

    Public Sub setincluir_en_reportes_de_deudas(incluir_en_reportes_de_deudas As String)
        v_incluir_en_reportes_de_deudas = incluir_en_reportes_de_deudas
    End Sub

    Public Sub setnro_casa_proveedor(nro_casa_proveedor As String)
        v_nro_casa_proveedor = nro_casa_proveedor
    End Sub

    Public Sub setpiso_proveedor(piso_proveedor As String)
        v_piso_proveedor = piso_proveedor
    End Sub

    Public Sub setdpto_proveedor(dpto_proveedor As String)
        v_dpto_proveedor = dpto_proveedor
    End Sub

    Public Sub setmail1_proveedor(mail1_proveedor As String)
        v_mail1_proveedor = mail1_proveedor
    End Sub

    Public Sub setmail2_proveedor(mail2_proveedor As String)
        v_mail2_proveedor = mail2_proveedor
    End Sub

    Public Sub setbarrio_proveedor(barrio_proveedor As String)
        v_barrio_proveedor = barrio_proveedor
    End Sub

    Public Sub setcp_proveedor(cp_proveedor As String)
        v_cp_proveedor = cp_proveedor
    End Sub

    Public Sub setloc_proveedor(loc_proveedor As String)
        v_loc_proveedor = loc_proveedor
    End Sub

    Public Sub setprov_proveedor(prov_proveedor As String)
        v_prov_proveedor = prov_proveedor
    End Sub

    Public Sub setcel_proveedor(cel_proveedor As String)
        v_cel_proveedor = cel_proveedor
    End Sub

    Public Sub setfax_proveedor(fax_proveedor As String)
        v_fax_proveedor = fax_proveedor
    End Sub

    Public Sub setib_proveedor(ib_proveedor As String)
        v_ib_proveedor = ib_proveedor
    End Sub

    ''' <summary>
    ''' Parses the text with CDate under the current culture and stores it as year-month-day, which
    ''' PostgreSQL reads the same way whatever the client culture. Text that is not a date raises
    ''' InvalidCastException here rather than at save time. nuevoProveedor empties the field without
    ''' passing through this setter.
    ''' </summary>
    Public Sub setfec_ing_proveedor(fec_ing_proveedor As String)
        v_fec_ing_proveedor = Format(CDate(fec_ing_proveedor), "yyyy-MM-dd")
    End Sub

    Public Sub settel_proveedor(tel_proveedor As String)
        v_tel_proveedor = tel_proveedor
    End Sub

    Public Sub setcont1_proveedor(cont1_proveedor As String)
        v_cont1_proveedor = cont1_proveedor
    End Sub

    Public Sub setcont2_proveedor(cont2_proveedor As String)
        v_cont2_proveedor = cont2_proveedor
    End Sub

    Public Sub setweb_proveedor(web_proveedor As String)
        v_web_proveedor = web_proveedor
    End Sub

    Public Sub setobs_proveedor(obs_proveedor As String)
        v_obs_proveedor = obs_proveedor
    End Sub

    ''' <summary>
    ''' Once saved, this key is what getTasa_General_IVA, getTasa_Diferencial_IVA and
    ''' getSituacion_IVA follow to tipos_iva.
    ''' </summary>
    Public Sub setfk_id_tipo_iva(fk_id_tipo_iva As String)
        v_fk_id_tipo_iva = fk_id_tipo_iva
    End Sub

    Public Sub setfk_id_tipo_documento(fk_id_tipo_documento As String)
        v_fk_id_tipo_documento = fk_id_tipo_documento
    End Sub

    Public Sub setfk_id_condicion_compra(fk_id_condicion_compra As String)
        v_fk_id_condicion_compra = fk_id_condicion_compra
    End Sub

    ''' <summary>
    ''' nuevoProveedor defaults this key to 0, while the other keys default to empty text.
    ''' </summary>
    Public Sub setfk_id_tipo_comprobante_compra(fk_id_tipo_comprobante_compra As String)
        v_fk_id_tipo_comprobante_compra = fk_id_tipo_comprobante_compra
    End Sub

    ''' <summary>
    ''' Trimmed on entry so the stored bank data has no leading or trailing spaces; a Nothing
    ''' argument raises.
    ''' </summary>
    Public Sub setcbu_proveedor(cbu_proveedor As String)
        v_cbu_proveedor = cbu_proveedor.Trim
    End Sub

    Public Sub setcbu_doc_proveedor(cbu_doc_proveedor As String)
        v_cbu_doc_proveedor = cbu_doc_proveedor.Trim
    End Sub

    Public Sub setcbu_tit_proveedor(cbu_tit_proveedor As String)
        v_cbu_tit_proveedor = cbu_tit_proveedor.Trim
    End Sub

    ''' <summary>
    ''' Overwrites every editable column of the row whose id is idProveedor with the current fields.
    ''' The fields should first be loaded with getProveedor or fully set: an empty flag or number
    ''' raises, and a text field left as Nothing is written as an empty string. The result of
    ''' actualizacion is not passed back to the caller.
    ''' </summary>
    Public Sub actualizarProveedor(idProveedor As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")
        ' Finally closes the connection even when one of the conversions below raises.
        Try

        query = "UPDATE proveedores "
        query &= "SET cuit_proveedor = '" & sqlTexto(v_cuit_proveedor) & "', "
        query &= "raz_soc_proveedor = '" & sqlTexto(v_raz_soc_proveedor) & "', "
        query &= "nom_fan_proveedor = '" & sqlTexto(v_nom_fan_proveedor) & "', "
        query &= "calle_proveedor = '" & sqlTexto(v_calle_proveedor) & "', "
        query &= "nro_casa_proveedor = '" & sqlTexto(v_nro_casa_proveedor) & "', "
        query &= "piso_proveedor = '" & sqlTexto(v_piso_proveedor) & "', "
        query &= "dpto_proveedor = '" & sqlTexto(v_dpto_proveedor) & "', "
        query &= "barrio_proveedor = '" & sqlTexto(v_barrio_proveedor) & "', "
        query &= "mail1_proveedor = '" & sqlTexto(v_mail1_proveedor) & "', "
        query &= "mail2_proveedor = '" & sqlTexto(v_mail2_proveedor) & "', "
        query &= "cbu_proveedor = '" & sqlTexto(v_cbu_proveedor) & "', "
        query &= "cbu_doc_proveedor = '" & sqlTexto(v_cbu_doc_proveedor) & "', "
        query &= "cbu_tit_proveedor = '" & sqlTexto(v_cbu_tit_proveedor) & "', "
        query &= "cp_proveedor = '" & sqlTexto(v_cp_proveedor) & "', "
        query &= "loc_proveedor = '" & sqlTexto(v_loc_proveedor) & "', "
        query &= "prov_proveedor = '" & sqlTexto(v_prov_proveedor) & "', "
        query &= "cel_proveedor = '" & sqlTexto(v_cel_proveedor) & "', "
        query &= "fax_proveedor = '" & sqlTexto(v_fax_proveedor) & "', "
        query &= "ib_proveedor = '" & sqlTexto(v_ib_proveedor) & "', "
        ' Same boolean rule as the inserts: CBool output is written unquoted as True or False.
        query &= "es_activo = " & CBool(v_es_activo) & ", "
        query &= "incluir_en_reportes_de_deudas = " & CBool(v_incluir_en_reportes_de_deudas) & ", "
        query &= "incluir_deuda_en_situacion = " & CBool(v_incluir_deuda_en_situacion) & ", "
        query &= "genera_retencion_ganancia = " & CBool(v_genera_retencion_ganancia) & ", "
        query &= "porcentaje_descuento_pago_termino = " & CDbl(v_porcentaje_descuento_pago_termino).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "porc_bon_1_proveedor = " & CDbl(v_porc_bon_1_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "porc_bon_2_proveedor = " & CDbl(v_porc_bon_2_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "porc_bon_3_proveedor = " & CDbl(v_porc_bon_3_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "porc_bon_4_proveedor = " & CDbl(v_porc_bon_4_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "porc_bon_total_escalonado_proveedor = " & CDbl(v_porc_bon_total_escalonado_proveedor).ToString(CultureInfo.InvariantCulture) & ", "
        query &= "fk_id_transporte = " & CLng(v_fk_id_transporte) & ", "
        query &= "fk_id_tipo_documento = " & CLng(v_fk_id_tipo_documento) & ", "
        query &= "fk_id_proveedor_viajante = " & CLng(v_fk_id_proveedor_viajante) & ", "
        query &= "fk_id_condicion_compra = " & CLng(v_fk_id_condicion_compra) & ", "
        query &= "fk_id_retencion_ganancia_alicuota = " & CLng(v_fk_id_retencion_ganancia_alicuota) & ", "
        query &= "fk_id_cuenta_imputacion_item_compra = " & CLng(v_fk_id_cuenta_imputacion_item_compra) & ", "
        query &= "fk_id_plan_de_cuenta = " & CLng(v_fk_id_plan_de_cuenta) & ", "
        ' The date is written as quoted text. A value from setfec_ing_proveedor is in
        ' year-month-day form; a value loaded by getProveedor is written back as
        ' obtenerValorNoNulo returned it.
        query &= "fec_ing_proveedor = '" & sqlTexto(v_fec_ing_proveedor) & "', "
        query &= "tel_proveedor = '" & sqlTexto(v_tel_proveedor) & "', "
        query &= "cont1_proveedor = '" & sqlTexto(v_cont1_proveedor) & "', "
        query &= "cont2_proveedor = '" & sqlTexto(v_cont2_proveedor) & "', "
        query &= "web_proveedor = '" & sqlTexto(v_web_proveedor) & "', "
        query &= "obs_proveedor = '" & sqlTexto(v_obs_proveedor) & "', "
        ' This key goes through CInt here, while both inserts use CLng, so on update its value
        ' must fit in a 32-bit Integer.
        query &= "fk_id_tipo_comprobante_compra = " & CInt(v_fk_id_tipo_comprobante_compra) & ", "
        query &= "fk_id_tipo_iva = " & CLng(v_fk_id_tipo_iva) & " "
        ' idProveedor is a Long, so only digits reach the WHERE clause. An id with no row updates
        ' nothing.
        query &= "WHERE (id_proveedor = " & idProveedor & ")"

        conPostgreSQL.actualizacion(query)
        Finally
            conPostgreSQL.closeConection()
        End Try

    End Sub

    ''' <summary>
    ''' Updates only the stepped total discount and leaves every other column untouched. The Double
    ''' is written with a period as the decimal separator.
    ''' </summary>
    Public Function actualizarProveedorporc_bon_total_escalonado_proveedor(idProveedor As Long, porc_bon_total_escalonado_proveedor As Double) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        ' Unlike actualizarProveedor, this method reads no field of this object and returns what
        ' actualizacion reports.
        query = "UPDATE proveedores "
        query &= "SET porc_bon_total_escalonado_proveedor = " & porc_bon_total_escalonado_proveedor.ToString(CultureInfo.InvariantCulture) & " "
        query &= "WHERE (id_proveedor = " & idProveedor & ")"

        actualizarProveedorporc_bon_total_escalonado_proveedor = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()

    End Function

    ''' <summary>
    ''' Returned as stored, without Trim. After nuevoProveedor it is 0.
    ''' </summary>
    Public Function getfk_id_tipo_comprobante_compra() As String
        Return v_fk_id_tipo_comprobante_compra
    End Function

    ''' <summary>
    ''' Holds whatever was last loaded or set. After existeProveedorPorRazSoc or esDocumentoRepetido
    ''' finds a match, it is the id of the matching row.
    ''' </summary>
    Public Function getid_proveedor() As String
        Return v_id_proveedor
    End Function

    ''' <summary>
    ''' This and the other getters that call Trim raise NullReferenceException while their field is
    ''' still Nothing. Call nuevoProveedor, the setter or getProveedor first.
    ''' </summary>
    Public Function getnom_fan_proveedor() As String
        Return v_nom_fan_proveedor.Trim
    End Function

    Public Function getcuit_proveedor() As String
        Return v_cuit_proveedor.Trim
    End Function

    Public Function getraz_soc_proveedor() As String
        Return v_raz_soc_proveedor.Trim
    End Function

    Public Function getcalle_proveedor() As String
        Return v_calle_proveedor.Trim
    End Function

    Public Function getnro_casa_proveedor() As String
        Return v_nro_casa_proveedor.Trim
    End Function

    Public Function getpiso_proveedor() As String
        Return v_piso_proveedor.Trim
    End Function

    ''' <summary>
    ''' Not trimmed. It returns True after nuevoProveedor until the field is set or loaded.
    ''' </summary>
    Public Function getincluir_deuda_en_situacion() As String
        Return v_incluir_deuda_en_situacion
    End Function

    Public Function getdpto_proveedor() As String
        Return v_dpto_proveedor.Trim
    End Function

    Public Function getbarrio_proveedor() As String
        Return v_barrio_proveedor.Trim
    End Function

    Public Function getmail1_proveedor() As String
        Return v_mail1_proveedor.Trim
    End Function

    Public Function getmail2_proveedor() As String
        Return v_mail2_proveedor.Trim
    End Function

    Public Function getcp_proveedor() As String
        Return v_cp_proveedor.Trim
    End Function

    Public Function getloc_proveedor() As String
        Return v_loc_proveedor.Trim
    End Function

    Public Function getprov_proveedor() As String
        Return v_prov_proveedor.Trim
    End Function

    Public Function getcel_proveedor() As String
        Return v_cel_proveedor.Trim
    End Function

    Public Function getfax_proveedor() As String
        Return v_fax_proveedor.Trim
    End Function

    Public Function getib_proveedor() As String
        Return v_ib_proveedor.Trim
    End Function

    ''' <summary>
    ''' Returns the year-month-day text from the setter, or the text getProveedor loaded, without
    ''' Trim.
    ''' </summary>
    Public Function getfec_ing_proveedor() As String
        Return v_fec_ing_proveedor
    End Function

    Public Function gettel_proveedor() As String
        Return v_tel_proveedor.Trim
    End Function

    Public Function getcont1_proveedor() As String
        Return v_cont1_proveedor.Trim
    End Function

    Public Function getcont2_proveedor() As String
        Return v_cont2_proveedor.Trim
    End Function

    Public Function getweb_proveedor() As String
        Return v_web_proveedor.Trim
    End Function

    Public Function getobs_proveedor() As String
        Return v_obs_proveedor.Trim
    End Function

    Public Function getfk_id_tipo_documento() As String
        Return v_fk_id_tipo_documento
    End Function

    ''' <summary>
    ''' Filled only by getProveedor. Before that the field is Nothing and Trim raises.
    ''' </summary>
    Public Function getdes_tipo_documento() As String
        Return v_des_tipo_documento.Trim
    End Function

    Public Function getfk_id_condicion_compra() As String
        Return v_fk_id_condicion_compra
    End Function

    Public Function getdes_condicion_compra() As String
        Return v_des_condicion_compra.Trim
    End Function

    ''' <summary>
    ''' Loaded from the joined condiciones_compra row; no setter exists.
    ''' </summary>
    Public Function getdias_condicion_compra() As String
        Return v_dias_condicion_compra
    End Function

    Public Function getes_activo() As String
        Return v_es_activo
    End Function

    Public Function getincluir_en_reportes_de_deudas() As String
        Return v_incluir_en_reportes_de_deudas
    End Function

    Public Function getgenera_retencion_ganancia() As String
        Return v_genera_retencion_ganancia
    End Function

    Public Function getfk_id_retencion_ganancia_alicuota() As String
        Return v_fk_id_retencion_ganancia_alicuota
    End Function

    Public Function getfk_id_plan_de_cuenta() As String
        Return v_fk_id_plan_de_cuenta
    End Function

    ''' <summary>
    ''' Loaded from the joined retenciones_ganancias_alicuotas row. Only getProveedor sets it.
    ''' </summary>
    Public Function getporc_insc_retencion_ganancia_alicuota() As String
        Return v_porc_insc_retencion_ganancia_alicuota
    End Function

    Public Function getporc_bon_1_proveedor() As String
        Return v_porc_bon_1_proveedor
    End Function

    Public Function getporc_bon_2_proveedor() As String
        Return v_porc_bon_2_proveedor
    End Function

    Public Function getporc_bon_3_proveedor() As String
        Return v_porc_bon_3_proveedor
    End Function

    Public Function getporc_bon_4_proveedor() As String
        Return v_porc_bon_4_proveedor
    End Function

    ''' <summary>
    ''' Reflects the field, not the column. After
    ''' actualizarProveedorporc_bon_total_escalonado_proveedor the field keeps its previous value
    ''' until getProveedor runs again.
    ''' </summary>
    Public Function getporc_bon_total_escalonado_proveedor() As String
        Return v_porc_bon_total_escalonado_proveedor
    End Function

    ''' <summary>
    ''' Another value taken only from the joined retention row during getProveedor.
    ''' </summary>
    Public Function getimp_minimo_retencion_ganancia_alicuota() As String
        Return v_imp_minimo_retencion_ganancia_alicuota
    End Function

    Public Function getfk_id_proveedor_viajante() As String
        Return v_fk_id_proveedor_viajante
    End Function

    ''' <summary>
    ''' Returned without Trim, so it is Nothing until getProveedor has run.
    ''' </summary>
    Public Function getdes_proveedor_viajante() As String
        Return v_des_proveedor_viajante
    End Function

    Public Function getfk_id_tipo_iva() As String
        Return v_fk_id_tipo_iva
    End Function

    Public Function getdes_tipo_iva() As String
        Return v_des_tipo_iva.Trim
    End Function

    Public Function getdiscrimina_iva() As String
        Return v_discrimina_iva
    End Function

    Public Function getporcentaje_descuento_pago_termino() As String
        Return v_porcentaje_descuento_pago_termino
    End Function

    Public Function getfk_id_transporte() As String
        Return v_fk_id_transporte
    End Function

    ''' <summary>
    ''' Like the viajante description, this is returned untrimmed and is Nothing until getProveedor
    ''' loads it.
    ''' </summary>
    Public Function getdes_transporte() As String
        Return v_des_transporte
    End Function
    ''' <summary>
    ''' The field is a String but the function returns Long, so Visual Basic converts it on return.
    ''' The empty text that nuevoProveedor leaves raises InvalidCastException.
    ''' </summary>
    Public Function getfk_id_cuenta_imputacion_item_compra() As Long
        Return v_fk_id_cuenta_imputacion_item_compra
    End Function
    Public Function getdes_cuenta_imputacion_item_compra() As String
        Return v_des_cuenta_imputacion_item_compra
    End Function

    ''' <summary>
    ''' The three bank getters trim again on read, matching the trim applied by the setters and by
    ''' getProveedor.
    ''' </summary>
    Public Function getcbu_tit_proveedor() As String
        Return v_cbu_tit_proveedor.Trim
    End Function

    Public Function getcbu_doc_proveedor() As String
        Return v_cbu_doc_proveedor.Trim
    End Function

    Public Function getcbu_proveedor() As String
        Return v_cbu_proveedor.Trim
    End Function

    ''' <summary>
    ''' Loads one supplier and its related descriptions into the fields. The comma-separated FROM
    ''' list with equality conditions in WHERE behaves as inner joins. A supplier whose key finds no
    ''' row in any one of the seven related tables therefore returns no row at all.
    ''' </summary>
    Public Sub getProveedor(ByVal idProveedor As Long)
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.id_proveedor, "
        query &= "p.cuit_proveedor, "
        query &= "p.nom_fan_proveedor, "
        query &= "p.raz_soc_proveedor, "
        query &= "p.calle_proveedor, "
        query &= "p.nro_casa_proveedor, "
        query &= "p.piso_proveedor, "
        query &= "p.dpto_proveedor, "
        query &= "p.barrio_proveedor, "
        query &= "p.mail1_proveedor, "
        query &= "p.mail2_proveedor, "
        query &= "p.cp_proveedor, "
        query &= "p.loc_proveedor, "
        query &= "p.prov_proveedor, "
        query &= "p.fk_id_tipo_documento, "
        query &= "td.des_tipo_documento, "
        query &= "p.cel_proveedor, "
        query &= "p.fax_proveedor, "
        query &= "p.ib_proveedor, "
        query &= "p.fk_id_plan_de_cuenta, "
        query &= "cc.des_condicion_compra, "
        query &= "p.fk_id_condicion_compra, "
        query &= "cc.dias_condicion_compra, "
        query &= "p.incluir_deuda_en_situacion, "
        query &= "p.es_activo, "
        query &= "p.incluir_en_reportes_de_deudas, "
        query &= "p.fk_id_tipo_comprobante_compra, "
        query &= "p.fec_ing_proveedor, "
        query &= "p.tel_proveedor, "
        query &= "p.fk_id_transporte, "
        query &= "t.des_transporte, "
        query &= "p.cont1_proveedor, "
        query &= "p.cont2_proveedor, "
        query &= "p.web_proveedor, "
        query &= "p.genera_retencion_ganancia, "
        query &= "p.fk_id_retencion_ganancia_alicuota, "
        query &= "p.obs_proveedor, "
        query &= "p.fk_id_tipo_iva, "
        query &= "p.cbu_proveedor, "
        query &= "p.cbu_doc_proveedor, "
        query &= "p.cbu_tit_proveedor, "
        query &= "p.porcentaje_descuento_pago_termino, "
        query &= "p.porc_bon_1_proveedor, "
        query &= "p.porc_bon_2_proveedor, "
        query &= "p.porc_bon_3_proveedor, "
        query &= "p.porc_bon_4_proveedor, "
        query &= "p.porc_bon_total_escalonado_proveedor, "
        query &= "p.fk_id_proveedor_viajante, "
        query &= "pv.des_proveedor_viajante, "
        query &= "ti.des_tipo_iva, "
        query &= "ti.discrimina_iva, "
        query &= "rga.porc_insc_retencion_ganancia_alicuota, "
        query &= "rga.porc_no_insc_retencion_ganancia_alicuota, "
        query &= "rga.imp_minimo_retencion_ganancia_alicuota, "
        query &= "p.fk_id_cuenta_imputacion_item_compra, "
        query &= "ciic.des_cuenta_imputacion_item_compra "

        ' PostgreSQL folds unquoted identifiers to lower case, so this mixed-case table name
        ' refers to cuentas_imputacion_items_compras.
        query &= "FROM proveedores p, "
        query &= "condiciones_compra AS cc, "
        query &= "transportes AS t, "
        query &= "proveedores_viajantes AS pv, "
        query &= "tipos_documentos AS td, "
        query &= "Cuentas_Imputacion_Items_Compras AS ciic, "
        query &= "retenciones_ganancias_alicuotas AS rga, "
        query &= "tipos_iva AS ti "

        query &= "WHERE p.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND p.fk_id_retencion_ganancia_alicuota = rga.id_retencion_ganancia_alicuota "
        query &= "AND p.fk_id_condicion_compra = cc.id_condicion_compra "
        query &= "AND p.fk_id_tipo_documento = td.id_tipo_documento "
        query &= "AND p.fk_id_cuenta_imputacion_item_compra = ciic.id_cuenta_imputacion_item_compra "
        query &= "AND p.fk_id_transporte = t.id_transporte "
        query &= "AND p.fk_id_proveedor_viajante = pv.id_proveedor_viajante "
        ' idProveedor is a Long, so only digits are appended to the condition.
        query &= "AND p.id_proveedor = " & idProveedor & " "

        ' The fields below are read through getCampo after closeConection, from the same
        ' connection object that ran the query.
        conPostgreSQL.consultas(query)
        conPostgreSQL.closeConection()

        ' Each column is copied into its String field. Text columns and some keys pass through
        ' obtenerValorNoNulo, while percentages and several keys pass through obtenerNumeroNoNulo
        ' further down.
        v_id_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("id_proveedor"))
        v_cuit_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cuit_proveedor"))
        v_nom_fan_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nom_fan_proveedor"))
        v_raz_soc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("raz_soc_proveedor"))
        v_calle_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("calle_proveedor"))
        v_nro_casa_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("nro_casa_proveedor"))
        v_piso_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("piso_proveedor"))
        v_dpto_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dpto_proveedor"))
        v_barrio_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("barrio_proveedor"))
        v_mail1_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail1_proveedor"))
        v_mail2_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("mail2_proveedor"))
        v_cp_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cp_proveedor"))
        v_loc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("loc_Proveedor"))
        v_prov_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("prov_proveedor"))
        v_cel_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cel_proveedor"))
        v_ib_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("ib_proveedor"))
        v_fec_ing_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fec_ing_proveedor"))
        v_tel_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("tel_proveedor"))
        v_fax_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fax_proveedor"))
        v_cont1_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cont1_proveedor"))
        v_fk_id_tipo_documento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_documento"))
        v_des_tipo_documento = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_documento"))
        v_cont2_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cont2_proveedor"))
        v_web_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("web_proveedor"))
        v_obs_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("obs_proveedor"))
        v_fk_id_tipo_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_tipo_iva"))
        v_des_tipo_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_tipo_iva"))
        v_discrimina_iva = util.obtenerValorNoNulo(conPostgreSQL.getCampo("discrimina_iva"))
        v_fk_id_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_condicion_compra"))
        v_des_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_condicion_compra"))
        v_dias_condicion_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("dias_condicion_compra"))
        v_es_activo = util.obtenerValorNoNulo(conPostgreSQL.getCampo("es_activo"))
        v_incluir_en_reportes_de_deudas = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_en_reportes_de_deudas"))
        v_genera_retencion_ganancia = util.obtenerValorNoNulo(conPostgreSQL.getCampo("genera_retencion_ganancia"))
        ' These keys and percentages use obtenerNumeroNoNulo, while fk_id_transporte,
        ' fk_id_proveedor_viajante and fk_id_cuenta_imputacion_item_compra below use
        ' obtenerValorNoNulo. Whatever text results is what CLng or CDbl sees on the next save or
        ' update.
        v_fk_id_retencion_ganancia_alicuota = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_retencion_ganancia_alicuota"))
        v_fk_id_plan_de_cuenta = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_plan_de_cuenta"))
        v_porcentaje_descuento_pago_termino = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porcentaje_descuento_pago_termino"))
        ' porc_no_insc_retencion_ganancia_alicuota is selected in the query but is not stored in
        ' any field.
        v_porc_insc_retencion_ganancia_alicuota = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_insc_retencion_ganancia_alicuota"))
        v_porc_bon_1_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_1_proveedor"))
        v_porc_bon_2_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_2_proveedor"))
        v_porc_bon_3_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_3_proveedor"))
        v_porc_bon_4_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_4_proveedor"))
        v_porc_bon_total_escalonado_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("porc_bon_total_escalonado_proveedor"))
        v_imp_minimo_retencion_ganancia_alicuota = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("imp_minimo_retencion_ganancia_alicuota"))
        v_fk_id_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_transporte"))
        v_des_transporte = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_transporte"))
        v_fk_id_tipo_comprobante_compra = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_tipo_comprobante_compra"))
        v_fk_id_proveedor_viajante = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_proveedor_viajante"))
        v_des_proveedor_viajante = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_proveedor_viajante"))
        v_fk_id_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("fk_id_cuenta_imputacion_item_compra"))
        v_des_cuenta_imputacion_item_compra = util.obtenerValorNoNulo(conPostgreSQL.getCampo("des_cuenta_imputacion_item_compra"))
        v_incluir_deuda_en_situacion = util.obtenerValorNoNulo(conPostgreSQL.getCampo("incluir_deuda_en_situacion"))

        ' Trimmed on load, so the getters and a later update see the same text the setters would
        ' have stored.
        v_cbu_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbu_proveedor")).ToString.Trim
        v_cbu_doc_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbu_doc_proveedor")).ToString.Trim
        v_cbu_tit_proveedor = util.obtenerValorNoNulo(conPostgreSQL.getCampo("cbu_tit_proveedor")).ToString.Trim


    End Sub

    ''' <summary>
    ''' Returns True when a row has both the given razón social and the given teléfono. The same
    ''' name with a different phone is not a duplicate. MensajedeError is set only when the result
    ''' is True.
    ''' </summary>
    Public Function esProveedorRepetido(raz_soc_proveedor As String, tel_proveedor As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (raz_soc_proveedor = '" & sqlTexto(raz_soc_proveedor) & "')"
        query &= "AND (tel_proveedor = '" & sqlTexto(tel_proveedor) & "')"

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            esProveedorRepetido = False
        Else
            MensajedeError = "El proveedor ya está cargado !!"
            esProveedorRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Same check for an edit. The id_proveedor &lt;&gt; condition excludes the row being edited,
    ''' so saving it unchanged does not report itself as a duplicate.
    ''' </summary>
    Public Function esProveedorRepetidoActualizar(raz_soc_proveedor As String, tel_proveedor As String, id_proveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE ((raz_soc_proveedor = '" & sqlTexto(raz_soc_proveedor) & "')"
        query &= "AND (tel_proveedor = '" & sqlTexto(tel_proveedor) & "')) "
        query &= "AND (id_proveedor <> " & id_proveedor & ") "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            esProveedorRepetidoActualizar = False
        Else
            MensajedeError = "El proveedor ya está cargado !!"
            esProveedorRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Looks up by razón social alone. On a match it stores the id that getCampo returns in
    ''' v_id_proveedor, for getid_proveedor. With no match it sets the not-loaded message and leaves
    ''' v_id_proveedor unchanged.
    ''' </summary>
    Public Function existeProveedorPorRazSoc(ByVal strRazSoc As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (raz_soc_proveedor = '" & sqlTexto(strRazSoc) & "') "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            existeProveedorPorRazSoc = False
            MensajedeError = "El proveedor no está cargado !!"
        Else
            existeProveedorPorRazSoc = True
            v_id_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_proveedor"))
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Compares doc directly with cuit_proveedor, which setcuit_proveedor stores without hyphens or
    ''' periods. On a match it also copies that row's id into v_id_proveedor.
    ''' </summary>
    Public Function esDocumentoRepetido(doc As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (cuit_proveedor = '" & sqlTexto(doc) & "')"

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            esDocumentoRepetido = False
        Else
            MensajedeError = "El número de Documento / CUIT / CUIL / Etc., ya esta cargado !!"
            v_id_proveedor = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("id_proveedor"))
            esDocumentoRepetido = True
        End If
        conPostgreSQL.closeConection()
    End Function


    ''' <summary>
    ''' Edit-time version that skips the row with idProveedor. Unlike esDocumentoRepetido, it leaves
    ''' v_id_proveedor unchanged.
    ''' </summary>
    Public Function esDocumentoRepetidoActualizar(doc As String, idProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (cuit_proveedor = '" & sqlTexto(doc) & "') "
        query &= "AND (id_proveedor <> " & idProveedor & ") "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            esDocumentoRepetidoActualizar = False
        Else
            MensajedeError = "El número de Documento / CUIT / CUIL / Etc., ya esta cargado !!"
            esDocumentoRepetidoActualizar = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads tas_gen_iva from the tipos_iva row the supplier's fk_id_tipo_iva points to, in one
    ''' query, without touching this object's fields.
    ''' </summary>
    Public Function getTasa_General_IVA(id_proveedor As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ti.tas_gen_iva "
        query &= "FROM proveedores p, "
        query &= "tipos_iva as ti "
        query &= "WHERE p.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND p.id_proveedor = " & id_proveedor & " "
        conPostgreSQL.consultas(query)

        getTasa_General_IVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("tas_gen_iva"))
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same join as getTasa_General_IVA but returns tas_dif_iva.
    ''' </summary>
    Public Function getTasa_Diferencial_IVA(id_proveedor As Long) As Double
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT ti.tas_dif_iva "
        query &= "FROM proveedores p, "
        query &= "tipos_iva as ti "
        query &= "WHERE p.fk_id_tipo_iva = ti.id_tipo_iva "
        query &= "AND p.id_proveedor = " & id_proveedor & " "
        conPostgreSQL.consultas(query)

        getTasa_Diferencial_IVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("tas_dif_iva"))
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reads fk_id_tipo_iva straight from proveedores, with no join. A value comes back even when
    ''' the joins in getProveedor would find no row.
    ''' </summary>
    Public Function getSituacion_IVA(id_proveedor As Long) As Long
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT p.fk_id_tipo_iva "
        query &= "FROM proveedores p "
        query &= "WHERE p.id_proveedor = " & id_proveedor & " "
        conPostgreSQL.consultas(query)

        getSituacion_IVA = util.obtenerNumeroNoNulo(conPostgreSQL.getCampo("fk_id_tipo_iva"))
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Existence check by id. The not-loaded message is set only when no row is found.
    ''' </summary>
    Public Function existeProveedor(idProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (id_proveedor = " & idProveedor & ") "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            existeProveedor = False
            MensajedeError = "El proveedor no está cargado !!"
        Else
            existeProveedor = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reports whether any supplier row has fk_id_transporte equal to idT; it sets no message.
    ''' </summary>
    Public Function existeTransporte_en_Proveedores(idT As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (fk_id_transporte = " & idT & ") "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            existeTransporte_en_Proveedores = False
        Else
            existeTransporte_en_Proveedores = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Reports whether any supplier row has fk_id_proveedor_viajante equal to idV; it sets no
    ''' message.
    ''' </summary>
    Public Function existeViajante_en_Proveedores(idV As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "SELECT * "
        query &= "FROM proveedores "
        query &= "WHERE (fk_id_proveedor_viajante = " & idV & ") "

        conPostgreSQL.consultas(query)

        If (conPostgreSQL.estaVacio()) Then
            existeViajante_en_Proveedores = False
        Else
            existeViajante_en_Proveedores = True
        End If
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Deletes the row with idProveedor and returns what eliminacion reports. It does not call
    ''' existeProveedor or check any reference first.
    ''' </summary>
    Public Function eliminarProveedor(idProveedor As Long) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "DELETE "
        query &= "FROM proveedores "
        query &= "WHERE (id_proveedor = " & idProveedor & ") "

        eliminarProveedor = conPostgreSQL.eliminacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Changes only mail1_proveedor in the database. The v_mail1_proveedor field is not updated, so
    ''' getmail1_proveedor returns the old address until getProveedor runs again.
    ''' </summary>
    Public Function actualizarMail1(idProveedor As Long, strMail As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE proveedores "
        query &= "SET mail1_proveedor = '" & sqlTexto(strMail) & "' "
        query &= "WHERE (id_proveedor = " & idProveedor & ")"

        actualizarMail1 = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

    ''' <summary>
    ''' Same as actualizarMail1 for mail2_proveedor. The v_mail2_proveedor field also keeps its old
    ''' value until the next getProveedor.
    ''' </summary>
    Public Function actualizarMail2(idProveedor As Long, strMail As String) As Boolean
        conPostgreSQL = New clsConectarPostgreSQL
        conPostgreSQL.openConection("")

        query = "UPDATE proveedores "
        query &= "SET mail2_proveedor = '" & sqlTexto(strMail) & "' "
        query &= "WHERE (id_proveedor = " & idProveedor & ")"

        actualizarMail2 = conPostgreSQL.actualizacion(query)
        conPostgreSQL.closeConection()
    End Function

End Class
