' Writes the in-memory system settings back to the database as one UPDATE of the configuration row
' whose key is 1. The method opens a connection held in conPostgreSQL and builds a single SQL text
' in query by appending one "column = value" assignment per setting, read from the matching v_
' field. It then sends that text for execution and closes the connection in a Finally block. Flags
' and whole numbers are written as unquoted literals after VB conversion, and text is quoted with
' embedded quotes doubled. Decimals use invariant formatting so the statement does not depend on
' regional settings. Every listed column is overwritten on each call, so all v_ fields must hold
' the intended values beforehand.
Imports System.Data.Common
Imports ClasesConexionGestionIntegral
Partial Public Class clsConfiguracionSistema

    ''' <summary>
    ''' Takes no arguments and returns nothing; every value comes from the v_ fields. Any field left
    ''' unset overwrites the stored setting with False, 0 or empty text, because CBool and CInt of
    ''' Nothing give False and 0 and a Nothing string concatenates as empty. If any field holds
    ''' something CBool, CInt or CDbl cannot convert, an exception is thrown before the statement is
    ''' sent, so the row is left untouched.
    ''' </summary>
    Public Sub actualizarConfiguracion_Sistema()
        ' A new connection object is created on every call and stored in conPostgreSQL, which is
        ' not local to this method, replacing any previous object. The Finally block closes this
        ' same instance, so nothing between here and there should reassign that variable.
        conPostgreSQL = New ClasesConexionGestionIntegral.clsConectarPostgreSQL
        ' The connection is opened before the Try begins. If opening throws, the Finally below
        ' does not run and the exception goes straight to the caller with no statement built.
        conPostgreSQL.openConection("")
        ' Building the text and executing it both sit inside this Try, so the connection is closed
        ' whether the update succeeds or a conversion or database error is raised. There is no
        ' Catch, so errors still reach the caller.
        Try

        ' The statement is assembled in query one assignment at a time. Every appended piece ends
        ' with a comma and a space except the last one before WHERE. A new column should be added
        ' above that last line, or the comma must be moved; otherwise the database rejects the
        ' statement for a dangling or missing comma.
        query = "UPDATE configuracion_sistema "
        ' Text settings are wrapped in single quotes, and Replace doubles any quote inside the
        ' value, which is how SQL writes a literal quote. This keeps the literal ending where
        ' intended: a value a'b is sent as 'a''b' and stored as a'b. A Nothing field makes Replace
        ' return Nothing, so the column receives '' (empty text), not NULL.
        query = query & "SET aplicar_recibos_a_comprobantes = '" & Replace(v_aplicar_recibos_a_comprobantes, "'", "''") & "', "
        ' Flags go through CBool and are concatenated without quotes. VB renders a Boolean as the
        ' text True or False, which PostgreSQL reads as a boolean literal regardless of case; a
        ' True field therefore produces llevar_columna_obs_productos_mas_cerca = True.
        query = query & "llevar_columna_obs_productos_mas_cerca = " & CBool(v_llevar_columna_obs_productos_mas_cerca) & ", "
        query = query & "facturar_remito_tomar_importe_seteado_en_remito = " & CBool(v_facturar_remito_tomar_importe_seteado_en_remito) & ", "
        query = query & "recibos_nuevos_imputacion_automatica = " & CBool(v_recibos_nuevos_imputacion_automatica) & ", "
        query = query & "alertar_en_recibos_si_tiene_nc = " & CBool(v_alertar_en_recibos_si_tiene_nc) & ", "
        query = query & "tls_habilitado = " & CBool(v_tls_habilitado) & ", "
        query = query & "utilizar_tls12 = " & CBool(v_utilizar_tls12) & ", "
        query = query & "afip_validacion_local = " & CBool(v_afip_validacion_local) & ", "
        query = query & "pasar_pedido_facturado = " & CBool(v_pasar_pedido_facturado) & ", "
        query = query & "pedir_clave_nc_importe_producto_mayor = " & CBool(v_pedir_clave_nc_importe_producto_mayor) & ", "
        query = query & "identificar_usuario_al_facturar = " & CBool(v_identificar_usuario_al_facturar) & ", "
        query = query & "identificar_usuario_al_recibir = " & CBool(v_identificar_usuario_al_recibir) & ", "
        query = query & "recibos_detalla_items_cv = " & CBool(v_recibos_detalla_items_cv) & ", "
        query = query & "pagos_utilizar_saldos_sin_imputar_pagos_nuevos = " & CBool(v_pagos_utilizar_saldos_sin_imputar_pagos_nuevos) & ", "
        query = query & "utilizar_descuento_valor_declarado_remitos = " & CBool(v_utilizar_descuento_valor_declarado_remitos) & ", "
        query = query & "aplicar_descuento_items_en_conceptos_venta = " & CBool(v_aplicar_descuento_items_en_conceptos_venta) & ", "
        query = query & "recibos_utilizar_saldos_sin_imputar_recibos_nuevos = " & CBool(v_recibos_utilizar_saldos_sin_imputar_recibos_nuevos) & ", "
        query = query & "permitir_facturacion_por_lotes = " & CBool(v_permitir_facturacion_por_lotes) & ", "
        query = query & "permitir_actualizar_productos_por_precio_venta = " & CBool(v_permitir_actualizar_productos_por_precio_venta) & ", "
        query = query & "habilitar_busqueda_rapida_productos = " & CBool(v_habilitar_busqueda_rapida_productos) & ", "
        query = query & "agregar_iva_costo_producto_listado_stock = " & CBool(v_agregar_iva_costo_producto_listado_stock) & ", "
        query = query & "agregar_iva_costo_producto_utilidad_bruta = " & CBool(v_agregar_iva_costo_producto_utilidad_bruta) & ", "
        query = query & "solo_imprimir_primer_pagina_nc = " & CBool(v_solo_imprimir_primer_pagina_nc) & ", "
        query = query & "mostrar_imagenes_productos = " & CBool(v_mostrar_imagenes_productos) & ", "
        query = query & "mostrar_imagenes_listas_precios = " & CBool(v_mostrar_imagenes_listas_precios) & ", "
        query = query & "mostrar_imagenes_productos_remotos = " & CBool(v_mostrar_imagenes_productos_remotos) & ", "
        query = query & "mostrar_stock_detalle_productos_remotos = " & CBool(v_mostrar_stock_detalle_productos_remotos) & ", "
        query = query & "mostrar_stock_productos_remotos = " & CBool(v_mostrar_stock_productos_remotos) & ", "
        query = query & "mostrar_columna_producto_sin_iva = " & CBool(v_mostrar_columna_producto_sin_iva) & ", "
        query = query & "permitir_cambiar_importe_recibo_en_cv = " & CBool(v_permitir_cambiar_importe_recibo_en_cv) & ", "
        query = query & "facturar_pedido_tomar_importe_seteado_en_pedido = " & CBool(v_facturar_pedido_tomar_importe_seteado_en_pedido) & ", "
        query = query & "tildar_stock_al_abrir_facturador_f_uno = " & CBool(v_tildar_stock_al_abrir_facturador_f_uno) & ", "
        query = query & "abm_productos_col_proveedor_comparativa = " & CBool(v_abm_productos_col_proveedor_comparativa) & ", "
        query = query & "listado_stock_incluir_impuestos = " & CBool(v_listado_stock_incluir_impuestos) & ", "
        query = query & "advertir_comprobantes_x_con_alicuota_iva = " & CBool(v_advertir_comprobantes_x_con_alicuota_iva) & ", "
        query = query & "bloquear_comprobantes_x_con_alicuota_iva = " & CBool(v_bloquear_comprobantes_x_con_alicuota_iva) & ", "
        query = query & "controlar_items_de_pedidos_al_remitar = " & CBool(v_controlar_items_de_pedidos_al_remitar) & ", "
        query = query & "controlar_items_de_pedidos_al_facturar = " & CBool(v_controlar_items_de_pedidos_al_facturar) & ", "
        query = query & "cambiar_nombre_impresora_redireccionada = " & CBool(v_cambiar_nombre_impresora_redireccionada) & ", "
        query = query & "mostrar_col_nom_fan_primero_clientes = " & CBool(v_mostrar_col_nom_fan_primero_clientes) & ", "
        query = query & "mostrar_ean_facturador = " & CBool(v_mostrar_ean_facturador) & ", "
        query = query & "mostrar_col_unidades_x_bulto_en_listados_stock = " & CBool(v_mostrar_col_unidades_x_bulto_en_listados_stock) & ", "
        query = query & "mostrar_ean = " & CBool(v_mostrar_ean) & ", "
        query = query & "alias_cbu_fce = '" & Replace(v_alias_cbu_fce, "'", "''") & "', "
        query = query & "cbu_fce = '" & Replace(v_cbu_fce, "'", "''") & "', "
        ' Decimal values go through CDbl and are formatted with the invariant culture, so the
        ' separator is always a period. On a machine whose culture uses a comma, 1500.5 would
        ' otherwise print as 1500,5, and that comma would be read as the start of the next
        ' assignment, breaking the SET list.
        query = query & "importe_minimo_fce = " & CDbl(v_importe_minimo_fce).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' This setting and tipo_redondeo below are stored as text rather than flags and are quoted
        ' and escaped like aplicar_recibos_a_comprobantes. The string is passed exactly as held,
        ' with no check against any set of allowed values here.
        query = query & "aplicar_pagos_a_comprobantes = '" & Replace(v_aplicar_pagos_a_comprobantes, "'", "''") & "', "
        query = query & "tipo_redondeo = '" & Replace(v_tipo_redondeo, "'", "''") & "', "
        query = query & "mostrar_selector_actividades_facturador = " & CBool(v_mostrar_selector_actividades_facturador) & ", "
        query = query & "ocultar_conceptos_en_ventas = " & CBool(v_ocultar_conceptos_en_ventas) & ", "

        query = query & "enviar_por_email_recibos_cuando_se_crean = " & CBool(v_enviar_por_email_recibos_cuando_se_crean) & ", "
        query = query & "guardar_saldo_ctacte_en_recibo = " & CBool(v_guardar_saldo_ctacte_en_recibo) & ", "
        query = query & "preguntar_conserva_datos_alta_compra = " & CBool(v_preguntar_conserva_datos_alta_compra) & ", "
        query = query & "mostrar_stock_facturador = " & CBool(v_mostrar_stock_facturador) & ", "
        query = query & "utilizar_marcas_rubros_en_pedidos_remotos = " & CBool(v_utilizar_marcas_rubros_en_pedidos_remotos) & ", "
        query = query & "titulo_al_enviar_correos_electronicos_raz_soc = " & CBool(v_titulo_al_enviar_correos_electronicos_raz_soc) & ", "
        query = query & "predeterminar_tab_productos_en_cv = " & CBool(v_predeterminar_tab_productos_en_cv) & ", "
        query = query & "validar_items_facturas_ventas_iva_veintiuno = " & CBool(v_validar_items_facturas_ventas_iva_veintiuno) & ", "
        query = query & "solo_facturar_iva_estandar = " & CBool(v_solo_facturar_iva_estandar) & ", "
        query = query & "preguntar_si_elimina_remitos_compra = " & CBool(v_preguntar_si_elimina_remitos_compra) & ", "
        query = query & "traer_obs_clientes_remitos_ventas = " & CBool(v_traer_obs_clientes_remitos_ventas) & ", "
        query = query & "actualizar_cantidad_bultos_remitos_ventas = " & CBool(v_actualizar_cantidad_bultos_remitos_ventas) & ", "
        query = query & "redondear_precios_productos = " & CBool(v_redondear_precios_productos) & ", "
        query = query & "imprimir_recibos_cuando_se_crean = " & CBool(v_imprimir_recibos_cuando_se_crean) & ", "
        query = query & "imprimir_cc_cuando_se_crean = " & CBool(v_imprimir_cc_cuando_se_crean) & ", "
        query = query & "habilitar_busqueda_incremental = " & CBool(v_habilitar_busqueda_incremental) & ", "
        query = query & "discontinuar_productos_con_stock_cero = " & CBool(v_discontinuar_productos_con_stock_cero) & ", "
        query = query & "es_agente_de_percepcion = " & CBool(v_es_agente_de_percepcion) & ", "
        query = query & "mantener_cliente_al_facturar = " & CBool(v_mantener_cliente_al_facturar) & ", "
        query = query & "resaltar_productos_en_promocion = " & CBool(v_resaltar_productos_en_promocion) & ", "
        query = query & "facturar_buscar_clientes_nombre_fantasia = " & CBool(v_facturar_buscar_clientes_nombre_fantasia) & ", "
        ' The column name here differs from the field that feeds it: the column uses "compras" and
        ' "desc" where the field has "en_compras" and "descuento". Nothing checks that fields and
        ' columns correspond, so a rename on either side must keep this pairing by hand.
        query = query & "actualiza_costo_producto_compras_aplicando_desc_pago_termino = " & CBool(v_actualiza_costo_producto_en_compras_aplicando_descuento_pago_termino) & ", "
        query = query & "verificar_orden_compra_en_remito_venta = " & CBool(v_verificar_orden_compra_en_remito_venta) & ", "
        query = query & "verificar_orden_compra_en_cv = " & CBool(v_verificar_orden_compra_en_cv) & ", "
        query = query & "obligar_orden_compra_en_cv = " & CBool(v_obligar_orden_compra_en_cv) & ", "
        query = query & "obligar_orden_compra_en_remito_venta = " & CBool(v_obligar_orden_compra_en_remito_venta) & ", "
        query = query & "presupuestos_imprimir_por_situacion_iva = " & CBool(v_presupuestos_imprimir_por_situacion_iva) & ", "
        query = query & "presupuesto_agregar_impresion_detallada = " & CBool(v_presupuesto_agregar_impresion_detallada) & ", "
        query = query & "utilizar_signo_opuesto_desc_general_cv = " & CBool(v_utilizar_signo_opuesto_desc_general_cv) & ", "
        query = query & "ocultar_notas_credito_ctacte_clientes = " & CBool(v_ocultar_notas_credito_ctacte_clientes) & ", "
        query = query & "discriminar_notas_credito_en_total_recibo = " & CBool(v_discriminar_notas_credito_en_total_recibo) & ", "
        ' The three mode flags are written independently. This method does not stop more than one
        ' of them being True at once, so any rule between them has to be kept by whatever sets the
        ' fields.
        query = query & "modo_solo_facturador = " & CBool(v_modo_solo_facturador) & ", "
        query = query & "modo_solo_facturador_y_caja = " & CBool(v_modo_solo_facturador_y_caja) & ", "
        query = query & "modo_solo_facturador_compras_y_caja = " & CBool(v_modo_solo_facturador_compras_y_caja) & ", "
        query = query & "descuenta_stock_remitos = " & CBool(v_descuenta_stock_remitos) & ", "
        query = query & "descuenta_stock_facturas = " & CBool(v_descuenta_stock_facturas) & ", "
        query = query & "suma_stock_facturas_compras = " & CBool(v_suma_stock_facturas_compras) & ", "
        query = query & "habilitar_modulo_garantias = " & CBool(v_habilitar_modulo_garantias) & ", "
        query = query & "pedidos_remotos = " & CBool(v_pedidos_remotos) & ", "
        query = query & "identificarse_en_pedidos_remotos = " & CBool(v_identificarse_en_pedidos_remotos) & ", "
        query = query & "utilizar_busqueda_productos_en_cv = " & CBool(v_utilizar_busqueda_productos_en_cv) & ", "
        query = query & "es_retencion_de_ganancias = " & CBool(v_es_retencion_de_ganancias) & ", "
        query = query & "es_retencion_inluida_e_total_a_pagar = " & CBool(v_es_retencion_inluida_e_total_a_pagar) & ", "
        query = query & "imprime_qr = " & CBool(v_imprime_qr) & ", "
        query = query & "verificar_CUIT_en_AFIP_al_Facturar = " & CBool(v_verificar_CUIT_en_AFIP_al_Facturar) & ", "
        query = query & "advertir_CUIT_en_AFIP_al_Facturar = " & CBool(v_advertir_CUIT_en_AFIP_al_Facturar) & ", "
        query = query & "busqueda_clientes_proveedores_por_razon_social = " & CBool(v_busqueda_clientes_proveedores_por_razon_social) & ", "
        ' Quoted like the other text settings. The value is sent as it stands, with no trimming or
        ' length check, so any length limit on the column is enforced only by the database.
        query = query & "clave_segundo_control_dias_credito = '" & Replace(v_clave_segundo_control_dias_credito, "'", "''") & "', "
        query = query & "agregar_correo_electronico_cco = " & CBool(v_agregar_correo_electronico_cco) & ", "
        query = query & "direccion_correo_cco = '" & Replace(v_direccion_correo_cco, "'", "''") & "', "
        query = query & "impresion_pagos_notas_creditos_como_imputacion = " & CBool(v_impresion_pagos_notas_creditos_como_imputacion) & ", "
        query = query & "avisar_no_dia_actual_en_carga_recibos = " & CBool(v_avisar_no_dia_actual_en_carga_recibos) & ", "
        query = query & "cargar_producto_selector_facturacion = " & CBool(v_cargar_producto_selector_facturacion) & ", "
        query = query & "clave_primer_control_dias_credito = '" & Replace(v_clave_primer_control_dias_credito, "'", "''") & "', "
        query = query & "servidor_smtp = '" & Replace(v_servidor_smtp, "'", "''") & "', "
        query = query & "observaciones_presupuesto = '" & Replace(v_observaciones_presupuesto, "'", "''") & "', "
        query = query & "nota_presupuesto = '" & Replace(v_nota_presupuesto, "'", "''") & "', "
        query = query & "observaciones_remito_compra = '" & Replace(v_observaciones_remito_compra, "'", "''") & "', "
        ' Long free text such as these bodies and footers is embedded whole in the statement. Line
        ' breaks and other characters pass through unchanged, because Replace alters only single
        ' quotes.
        query = query & "cuerpo_correo = '" & Replace(v_cuerpo_correo, "'", "''") & "', "
        query = query & "pie_comprobante_venta = '" & Replace(v_pie_comprobante_venta, "'", "''") & "', "
        query = query & "autentificacion_requerida_smtp = '" & Replace(v_autentificacion_requerida_smtp, "'", "''") & "',  "
        query = query & "nombre_cuenta_smtp = '" & Replace(v_nombre_cuenta_smtp, "'", "''") & "',  "
        query = query & "contrasena_smtp = '" & Replace(v_contrasena_smtp, "'", "''") & "', "
        query = query & "cuenta_correo = '" & Replace(v_cuenta_correo, "'", "''") & "', "
        query = query & "razon_social = '" & Replace(v_razon_social, "'", "''") & "', "
        query = query & "nombre_fantasia_empresa = '" & Replace(v_nombre_fantasia_empresa, "'", "''") & "', "
        query = query & "cuit_empresa = '" & Replace(v_cuit_empresa, "'", "''") & "', "
        query = query & "domicilio_empresa = '" & Replace(v_domicilio_empresa, "'", "''") & "', "
        query = query & "cond_iva_empresa = '" & Replace(v_cond_iva_empresa, "'", "''") & "', "
        query = query & "ib_empresa = '" & Replace(v_ib_empresa, "'", "''") & "', "
        ' The date is written as quoted text, not converted from a Date value, so the column's
        ' type decides how the string is read. The field must already hold text in a format the
        ' database accepts, or the whole update fails and no setting is saved.
        query = query & "fec_ini_actividades = '" & Replace(v_fec_ini_actividades, "'", "''") & "', "
        ' Whole numbers use CInt, which rounds fractional input to the nearest even integer on
        ' ties (2.5 becomes 2, 3.5 becomes 4) and throws OverflowException outside the Int32
        ' range. No other range check is made, so zero or negative branch numbers are written as
        ' given.
        query = query & "nro_suc_factura = " & CInt(v_nro_suc_factura) & ", "
        query = query & "nro_suc_remito = " & CInt(v_nro_suc_remito) & ", "
        query = query & "nro_suc_remito_transito = " & CInt(v_nro_suc_remito_transito) & ", "
        query = query & "fk_id_concepto_incluido = " & CInt(v_fk_id_concepto_incluido) & ", "
        query = query & "nro_suc_pago = " & CInt(v_nro_suc_pago) & ", "
        query = query & "nro_suc_recibo = " & CInt(v_nro_suc_recibo) & ", "
        ' Uses the same invariant formatting as importe_minimo_fce. If the field is a string, CDbl
        ' parses it with the current culture, so only the output side is culture-independent.
        query = query & "diferencia_valida = " & CDbl(v_diferencia_valida).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "importe_maximo_sin_doc = " & CDbl(v_importe_maximo_sin_doc).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        ' The percentage is stored exactly as held, without conversion to a fraction: 5.25 is
        ' written as 5.25, not 0.0525.
        query = query & "porcentaje_descuento_clientes_pago_termino = " & CDbl(v_porcentaje_descuento_clientes_pago_termino).ToString(System.Globalization.CultureInfo.InvariantCulture) & ", "
        query = query & "permitir_agregar_comprobantes_no_validados = " & CBool(v_permitir_agregar_comprobantes_no_validados) & ", "
        query = query & "cerrar_ventana_imprimir_factura = " & CBool(v_cerrar_ventana_imprimir_factura) & ", "
        query = query & "alta_cv_llevar_foco_al_producto = " & CBool(v_alta_cv_llevar_foco_al_producto) & ", "
        query = query & "presupuesto_cambio_precios_sin_preguntar_si_esta_vencido = " & CBool(v_presupuesto_cambio_precios_sin_preguntar_si_esta_vencido) & ", "
        query = query & "dias_venc_presupuesto = " & CInt(v_dias_venc_presupuesto) & ", "
        query = query & "genera_asientos_contables = " & CBool(v_genera_asientos_contables) & ", "
        query = query & "genera_asientos_contables_ctacte = " & CBool(v_genera_asientos_contables_ctacte) & ", "
        query = query & "aplica_porcentaje_descuento_clientes = " & CBool(v_aplica_porcentaje_descuento_clientes) & ", "
        query = query & "cero_iva_items_comprobante_x = " & CBool(v_cero_iva_items_comprobante_x) & ", "
        query = query & "preguntar_si_actualiza_costo_producto_en_compras = " & CBool(v_preguntar_si_actualiza_costo_producto_en_compras) & ", "
        query = query & "utilizar_solo_conceptos_estandares_en_ventas = " & CBool(v_utilizar_solo_conceptos_estandares_en_ventas) & ", "
        query = query & "admite_ordenes_produccion = " & CBool(v_admite_ordenes_produccion) & ", "
        query = query & "actualizar_costos_formulas_automatico = " & CBool(v_actualizar_costos_formulas_automatico) & ", "
        query = query & "actualizar_costos_formulas_automatico_en_producto_producido = " & CBool(v_actualizar_costos_formulas_automatico_en_producto_producido) & ", "
        query = query & "boton_alta_editar_producto_aceptar_predeterminado = " & CBool(v_boton_alta_editar_producto_aceptar_predeterminado) & ", "
        query = query & "es_tecla_cambio_ctcte_f10 = " & CBool(v_es_tecla_cambio_ctcte_f10) & ", "
        query = query & "ssl_habilitado = " & CBool(v_ssl_habilitado) & ", "
        query = query & "mantener_cantidad_facturador_en_uno = " & CBool(v_mantener_cantidad_facturador_en_uno) & ", "
        query = query & "descontar_pendientes_automatico = " & CBool(v_descontar_pendientes_automatico) & ", "
        query = query & "mostrar_stock_en_kgs = " & CBool(v_mostrar_stock_en_kgs) & ", "
        ' The timeout and the SMTP port are plain integers here. Values such as 0, a negative
        ' number or a port above 65535 pass through unchanged, because nothing checks them before
        ' the update.
        query = query & "tiempo_espera = " & CInt(v_tiempo_espera) & ", "
        query = query & "puerto_smtp = " & CInt(v_puerto_smtp) & ", "
        query = query & "inluir_presentacion_en_cv = " & CBool(v_inluir_presentacion_en_cv) & ", "
        query = query & "mostrar_saldo_vencido_al_facturar = " & CBool(v_mostrar_saldo_vencido_al_facturar) & ", "
        query = query & "mostrar_saldo_al_facturar = " & CBool(v_mostrar_saldo_al_facturar) & ", "
        query = query & "validar_fecha_vencimiento_constancia = " & CBool(v_validar_fecha_vencimiento_constancia) & ", "
        query = query & "comisiones_importe_bruto = " & CBool(v_comisiones_importe_bruto) & ", "
        query = query & "permitir_agrupamiento_stock = " & CBool(v_permitir_agrupamiento_stock) & ", "
        query = query & "conceptos_unitario_final_no_aplica = " & CBool(v_conceptos_unitario_final_no_aplica) & ", "
        query = query & "importe_unitario_neto = " & CBool(v_importe_unitario_neto) & ", "
        ' Copy and item counts also go through CInt, so a count of zero is stored as 0. Whatever
        ' reads these values decides how zero is treated.
        query = query & "cant_copias_factura = " & CInt(v_cant_copias_factura) & ", "
        query = query & "cant_copias_remito = " & CInt(v_cant_copias_remito) & ", "
        query = query & "cant_copias_remito_transito = " & CInt(v_cant_copias_remito_transito) & ", "
        query = query & "cant_copias_pago = " & CInt(v_cant_copias_pago) & ", "
        query = query & "cant_copias_comprobante_x = " & CInt(v_cant_copias_comprobante_x) & ", "
        query = query & "cant_copias_recibo = " & CInt(v_cant_copias_recibo) & ", "
        query = query & "cant_items_factura = " & CInt(v_cant_items_factura) & ", "
        query = query & "cant_decimales_compras = " & CInt(v_cant_decimales_compras) & ", "
        query = query & "cant_decimales_resto = " & CInt(v_cant_decimales_resto) & ", "

        ' This identifier uses CLng, a 64-bit conversion, whereas fk_id_concepto_incluido above
        ' uses CInt and throws beyond the Int32 range. Both are written as bare numbers without
        ' any check here that a matching referenced row exists.
        query = query & "fk_id_moneda_alta_cv = " & CLng(v_fk_id_moneda_alta_cv) & ", "
        query = query & "comprobantes_posteriores_meses = " & CInt(v_comprobantes_posteriores_meses) & ", "
        query = query & "comprobantes_posteriores_meses_ctacte_clientes = " & CInt(v_comprobantes_posteriores_meses_ctacte_clientes) & ", "
        query = query & "cantidad_items_impresion_reducida_comprobantes_ventas = " & CInt(v_cantidad_items_impresion_reducida_comprobantes_ventas) & ", "
        query = query & "direccion_correo_contador = '" & Replace(v_direccion_correo_contador, "'", "''") & "', "
        query = query & "comprobante_ventas_nuevos_imputacion_automatica = " & CBool(v_comprobante_ventas_nuevos_imputacion_automatica) & ", "
        query = query & "comprobante_compras_nuevos_imputacion_automatica = " & CBool(v_comprobante_compras_nuevos_imputacion_automatica) & ", "
        query = query & "aplica_descuento_sobre_unitario_final = " & CBool(v_aplica_descuento_sobre_unitario_final) & ", "
        query = query & "aplicar_cuentas_a_pagos = " & CBool(v_aplicar_cuentas_a_pagos) & ", "
        query = query & "aplicar_cuentas_a_recibos = " & CBool(v_aplicar_cuentas_a_recibos) & ", "
        query = query & "solo_facturar_iva_veintiuno = " & CBool(v_solo_facturar_iva_veintiuno) & ", "
        query = query & "solo_facturar_iva_cero = " & CBool(v_solo_facturar_iva_cero) & ", "
        query = query & "preguntar_si_agrega_remito_transito_despues_de_venta = " & CBool(v_preguntar_si_agrega_remito_transito_despues_de_venta) & ", "
        query = query & "permitir_facturacion_productos_sin_stock = " & CBool(v_permitir_facturacion_productos_sin_stock) & ", "
        query = query & "agregar_producto_doble_click_grilla_alta_venta = " & CBool(v_agregar_producto_doble_click_grilla_alta_venta) & ", "
        query = query & "advertir_producto_sin_stock_al_facturar = " & CBool(v_advertir_producto_sin_stock_al_facturar) & ", "
        query = query & "mostrar_selector_tipo_producto_facturador = " & CBool(v_mostrar_selector_tipo_producto_facturador) & ", "
        query = query & "mostrar_selector_tipo_clientes_facturador = " & CBool(v_mostrar_selector_tipo_clientes_facturador) & ", "
        query = query & "utilizar_caja_preterminada_en_usuario = " & CBool(v_utilizar_caja_preterminada_en_usuario) & ", "
        query = query & "mantener_datos_cheques_terceros = " & CBool(v_mantener_datos_cheques_terceros) & ", "
        query = query & "advertir_si_cambia_precio_producto_al_facturar = " & CBool(v_advertir_si_cambia_precio_producto_al_facturar) & ", "
        query = query & "advertir_si_cambia_desc_gral_cliente_al_facturar = " & CBool(v_advertir_si_cambia_desc_gral_cliente_al_facturar) & ", "
        query = query & "checkear_internet_mediante_ping = " & CBool(v_checkear_internet_mediante_ping) & ", "
        query = query & "actualiza_numero_recibo_automatico = " & CBool(v_actualiza_numero_recibo_automatico) & ", "
        query = query & "mostrar_saldo_dolares_cta_cte_clientes = " & CBool(v_mostrar_saldo_dolares_cta_cte_clientes) & ", "
        query = query & "preguntar_si_actualiza_precios_en_pedidos = " & CBool(v_preguntar_si_actualiza_precios_en_pedidos) & ", "
        query = query & "habilitar_controles_de_facturacion_en_remitos_ventas = " & CBool(v_habilitar_controles_de_facturacion_en_remitos_ventas) & ", "
        query = query & "mostrar_nro_recibo_pda = " & CBool(v_mostrar_nro_recibo_pda) & ", "
        query = query & "en_cuentas_imputacion_sumar_ctacte = " & CBool(v_en_cuentas_imputacion_sumar_ctacte) & ", "
        ' This is the last assignment, so it carries no trailing comma because WHERE follows
        ' directly. Like fec_ini_actividades, the date is sent as quoted text rather than a
        ' converted date, so its text format must suit the column.
        query = query & "fecha_tope = '" & Replace(v_fecha_tope, "'", "''") & "' "

        ' The filter fixes the target to the row whose key is 1, so the table is treated as
        ' holding one configuration row. If that row does not exist, the UPDATE changes nothing
        ' and inserts nothing, and this method does not look at any affected-row count.
        query = query & "WHERE id_configuracion_sistema = 1 "

        ' Sends the finished text to the connection's actualizacion method. Any exception it
        ' raises is not caught here and reaches the caller after the Finally closes the
        ' connection.
        conPostgreSQL.actualizacion(query)
        Finally
        ' Runs after both success and failure of the build or the execution, releasing the
        ' connection opened above. The next call creates a fresh connection object, so none is
        ' kept open between calls.
        conPostgreSQL.closeConection()
        End Try

    End Sub

End Class
