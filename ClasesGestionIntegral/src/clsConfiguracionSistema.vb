' Keeps the program's system-wide settings, one String field per option: flags are held as the
' text "True" or "False", counts as digit text, and company, mail and document data as plain text.
' nuevaConfiguracionSistema writes a fixed set of defaults straight into the fields. Each set...
' method overwrites exactly one field with the caller's string, without parsing or checking it.
' The reset and the setters write the same fields, so call order matters: a value set before a
' reset is lost for every field the reset assigns. An error-message field can be read and cleared
' by callers, and a utilities object and a query string are held per instance next to the
' settings.
Partial Public Class clsConfiguracionSistema
    ''' <summary>
    ''' A new utilities object is created for every instance as part of construction, before any
    ''' settings are assigned.
    ''' </summary>
    Dim util As New clsUtilidades

    ''' <summary>
    ''' Starts as Nothing. getMensajedeError returns Nothing, not empty text, until
    ''' limpiarMensajedeError has run.
    ''' </summary>
    Private MensajedeError As String

    Private query As String

    ''' <summary>
    ''' The identifier is a String like every option. nuevaConfiguracionSistema never assigns it, so
    ''' a reset keeps the identifier the instance already had, which is Nothing on a fresh object.
    ''' </summary>
    Private v_id_configuracion_sistema As String
    ''' <summary>
    ''' The nro_suc_ fields are held as text even though they carry numbers. The reset leaves them
    ''' as empty text, so any reader that converts them to a number has to cope with "".
    ''' </summary>
    Private v_nro_suc_factura As String
    Private v_nro_suc_remito As String
    Private v_nro_suc_remito_transito As String
    Private v_nro_suc_pago As String
    Private v_nro_suc_recibo As String
    Private v_diferencia_valida As String
    ''' <summary>
    ''' The cant_copias_ counts are also text and are emptied by the reset. A strict conversion such
    ''' as CInt raises an error on "", while Val returns 0, so the conversion a reader picks changes
    ''' the outcome after a reset.
    ''' </summary>
    Private v_cant_copias_factura As String
    Private v_cant_copias_remito As String
    Private v_cant_copias_remito_transito As String
    Private v_cant_copias_pago As String
    Private v_cant_copias_recibo As String
    Private v_cant_copias_comprobante_x As String
    Private v_clave_primer_control_dias_credito As String
    Private v_clave_segundo_control_dias_credito As String
    Private v_servidor_smtp As String
    Private v_autentificacion_requerida_smtp As String
    Private v_nombre_cuenta_smtp As String
    ''' <summary>
    ''' Reset to empty text together with the server, account name and port, so a reset clears the
    ''' whole SMTP block, not just one part of it.
    ''' </summary>
    Private v_contrasena_smtp As String
    Private v_cuenta_correo As String
    Private v_cbu_fce As String
    Private v_alias_cbu_fce As String
    Private v_importe_minimo_fce As String
    Private v_frecuencia_actualizacion_tareas As String
    Private v_cant_items_factura As String
    Private v_aplica_porcentaje_descuento_clientes As String
    ''' <summary>
    ''' The company fields (razon_social, cuit, domicilio, condición de IVA, ingresos brutos, fecha
    ''' de inicio, nombre de fantasía) are all emptied by the reset, so it clears identity data as
    ''' well as flags.
    ''' </summary>
    Private v_razon_social As String
    Private v_cuit_empresa As String
    Private v_fec_ini_actividades As String
    Private v_ib_empresa As String
    Private v_domicilio_empresa As String
    Private v_cond_iva_empresa As String
    Private v_nombre_fantasia_empresa As String
    Private v_cant_decimales_compras As String
    Private v_cant_decimales_resto As String
    Private v_aplicar_recibos_a_comprobantes As String
    Private v_aplicar_pagos_a_comprobantes As String
    Private v_direccion_correo_contador As String
    Private v_aplicar_cuentas_a_pagos As String
    Private v_aplicar_cuentas_a_recibos As String
    Private v_es_agente_de_percepcion As String
    Private v_importe_unitario_neto As String
    Private v_redondear_precios_productos As String
    Private v_observaciones_presupuesto As String
    Private v_nota_presupuesto As String
    Private v_pie_comprobante_venta As String
    Private v_comprobante_ventas_nuevos_imputacion_automatica As String
    Private v_comprobante_compras_nuevos_imputacion_automatica As String
    ''' <summary>
    ''' Dates are kept as text, so their format is whatever the setter's caller supplied. Nothing in
    ''' this class parses or normalises them.
    ''' </summary>
    Private v_fecha_tope As String
    Private v_importe_maximo_sin_doc As String
    Private v_inluir_presentacion_en_cv As String
    Private v_validar_fecha_vencimiento_constancia As String
    Private v_utilizar_solo_conceptos_estandares_en_ventas As String
    Private v_mostrar_saldo_vencido_al_facturar As String
    Private v_mostrar_saldo_al_facturar As String
    Private v_ssl_habilitado As String
    Private v_tiempo_espera As String
    Private v_puerto_smtp As String
    Private v_tls_habilitado As String
    Private v_tipo_redondeo As String
    Private v_preguntar_si_actualiza_costo_producto_en_compras As String
    Private v_imprimir_recibos_cuando_se_crean As String
    Private v_imprimir_cc_cuando_se_crean As String
    Private v_discontinuar_productos_con_stock_cero As String
    Private v_cero_iva_items_comprobante_x As String
    Private v_boton_alta_editar_producto_aceptar_predeterminado As String
    Private v_traer_obs_clientes_remitos_ventas As String
    Private v_mantener_cliente_al_facturar As String
    Private v_facturar_buscar_clientes_nombre_fantasia As String
    ''' <summary>
    ''' One of the few fields the reset gives a digit value: "0" rather than empty text.
    ''' </summary>
    Private v_cantidad_items_impresion_reducida_comprobantes_ventas As String
    Private v_comisiones_importe_bruto As String
    Private v_verificar_orden_compra_en_remito_venta As String
    Private v_agregar_correo_electronico_cco As String
    Private v_direccion_correo_cco As String
    Private v_presupuesto_agregar_impresion_detallada As String
    Private v_actualizar_cantidad_bultos_remitos_ventas As String
    Private v_utilizar_signo_opuesto_desc_general_cv As String
    Private v_ocultar_notas_credito_ctacte_clientes As String
    Private v_discriminar_notas_credito_en_total_recibo As String
    Private v_impresion_pagos_notas_creditos_como_imputacion As String
    Private v_busqueda_clientes_proveedores_por_razon_social As String
    Private v_utilizar_busqueda_productos_en_cv As String
    Private v_porcentaje_descuento_clientes_pago_termino As String
    Private v_es_tecla_cambio_ctcte_f10 As String
    Private v_permitir_agregar_comprobantes_no_validados As String
    Private v_es_retencion_de_ganancias As String
    Private v_es_retencion_inluida_e_total_a_pagar As String
    Private v_cuerpo_correo As String
    Private v_genera_asientos_contables As String
    Private v_genera_asientos_contables_ctacte As String
    Private v_descuenta_stock_remitos As String
    Private v_descuenta_stock_facturas As String
    Private v_suma_stock_facturas_compras As String
    Private v_pedidos_remotos As String
    Private v_identificarse_en_pedidos_remotos As String
    Private v_observaciones_remito_compra As String
    Private v_utilizar_marcas_rubros_en_pedidos_remotos As String
    Private v_preguntar_si_elimina_remitos_compra As String
    Private v_habilitar_busqueda_incremental As String
    Private v_predeterminar_tab_productos_en_cv As String
    Private v_titulo_al_enviar_correos_electronicos_raz_soc As String
    Private v_validar_items_facturas_ventas_iva_veintiuno As String
    Private v_fk_id_concepto_incluido As String
    Private v_enviar_por_email_recibos_cuando_se_crean As String
    Private v_actualiza_costo_producto_en_compras_aplicando_descuento_pago_termino As String
    Private v_modo_solo_facturador As String
    Private v_modo_solo_facturador_y_caja As String
    Private v_modo_solo_facturador_compras_y_caja As String
    Private v_solo_facturar_iva_veintiuno As String
    Private v_solo_facturar_iva_cero As String
    Private v_solo_facturar_iva_estandar As String
    Private v_preguntar_conserva_datos_alta_compra As String
    Private v_llevar_columna_obs_productos_mas_cerca As String
    Private v_mantener_cantidad_facturador_en_uno As String
    Private v_recibos_nuevos_imputacion_automatica As String
    Private v_recibos_utilizar_saldos_sin_imputar_recibos_nuevos As String
    Private v_pagos_utilizar_saldos_sin_imputar_pagos_nuevos As String
    Private v_utilizar_descuento_valor_declarado_remitos As String
    Private v_admite_ordenes_produccion As String
    Private v_actualizar_costos_formulas_automatico As String
    Private v_actualizar_costos_formulas_automatico_en_producto_producido As String
    Private v_recibos_detalla_items_cv As String
    Private v_permitir_facturacion_por_lotes As String
    Private v_permitir_agrupamiento_stock As String
    Private v_resaltar_productos_en_promocion As String
    Private v_habilitar_busqueda_rapida_productos As String
    Private v_conceptos_unitario_final_no_aplica As String
    Private v_permitir_facturacion_productos_sin_stock As String
    Private v_advertir_producto_sin_stock_al_facturar As String
    Private v_descontar_pendientes_automatico As String
    Private v_agregar_iva_costo_producto_listado_stock As String
    Private v_agregar_iva_costo_producto_utilidad_bruta As String
    Private v_preguntar_si_agrega_remito_transito_despues_de_venta As String
    Private v_solo_imprimir_primer_pagina_nc As String
    Private v_mostrar_imagenes_productos As String
    Private v_mostrar_imagenes_productos_remotos As String
    Private v_mostrar_stock_productos_remotos As String
    Private v_mostrar_stock_detalle_productos_remotos As String
    Private v_mostrar_columna_producto_sin_iva As String
    Private v_habilitar_modulo_garantias As String
    ''' <summary>
    ''' Both comprobantes_posteriores_meses fields default to "24" and change independently through
    ''' their own setters.
    ''' </summary>
    Private v_comprobantes_posteriores_meses As String
    Private v_comprobantes_posteriores_meses_ctacte_clientes As String
    Private v_agregar_producto_doble_click_grilla_alta_venta As String
    Private v_utilizar_caja_preterminada_en_usuario As String
    Private v_ocultar_conceptos_en_ventas As String
    Private v_permitir_actualizar_productos_por_precio_venta As String
    Private v_mostrar_selector_actividades_facturador As String
    Private v_mostrar_selector_tipo_producto_facturador As String
    Private v_mostrar_selector_tipo_clientes_facturador As String
    Private v_aplica_descuento_sobre_unitario_final As String
    Private v_checkear_internet_mediante_ping As String
    Private v_mostrar_imagenes_listas_precios As String
    Private v_utilizar_tls12 As String
    Private v_imprime_qr As String
    ''' <summary>
    ''' Neither CUIT check field is assigned by nuevaConfiguracionSistema. A reset leaves them as
    ''' they were, which is Nothing on a new instance.
    ''' </summary>
    Private v_verificar_CUIT_en_AFIP_al_Facturar As String
    Private v_advertir_CUIT_en_AFIP_al_Facturar As String
    Private v_afip_validacion_local As String
    Private v_verificar_orden_compra_en_cv As String
    Private v_obligar_orden_compra_en_cv As String
    Private v_obligar_orden_compra_en_remito_venta As String
    Private v_mostrar_stock_en_kgs As String
    Private v_identificar_usuario_al_facturar As String
    Private v_identificar_usuario_al_recibir As String
    Private v_pedir_clave_nc_importe_producto_mayor As String
    Private v_aplicar_descuento_items_en_conceptos_venta As String
    Private v_pasar_pedido_facturado As String
    Private v_mantener_datos_cheques_terceros As String
    Private v_avisar_no_dia_actual_en_carga_recibos As String
    Private v_advertir_si_cambia_precio_producto_al_facturar As String
    Private v_advertir_si_cambia_desc_gral_cliente_al_facturar As String
    Private v_en_cuentas_imputacion_sumar_ctacte As String
    Private v_mostrar_stock_facturador As String
    Private v_cerrar_ventana_imprimir_factura As String
    Private v_cargar_producto_selector_facturacion As String
    Private v_facturar_pedido_tomar_importe_seteado_en_pedido As String
    Private v_presupuestos_imprimir_por_situacion_iva As String
    Private v_guardar_saldo_ctacte_en_recibo As String
    Private v_tildar_stock_al_abrir_facturador_f_uno As String
    Private v_alertar_en_recibos_si_tiene_nc As String
    Private v_abm_productos_col_proveedor_comparativa As String
    Private v_listado_stock_incluir_impuestos As String
    Private v_advertir_comprobantes_x_con_alicuota_iva As String
    Private v_bloquear_comprobantes_x_con_alicuota_iva As String
    Private v_facturar_remito_tomar_importe_seteado_en_remito As String
    Private v_controlar_items_de_pedidos_al_remitar As String
    Private v_controlar_items_de_pedidos_al_facturar As String
    Private v_cambiar_nombre_impresora_redireccionada As String
    Private v_alta_cv_llevar_foco_al_producto As String
    Private v_actualiza_numero_recibo_automatico As String
    Private v_fk_id_moneda_alta_cv As String
    Private v_mostrar_saldo_dolares_cta_cte_clientes As String
    Private v_mostrar_nro_recibo_pda As String
    Private v_mostrar_col_nom_fan_primero_clientes As String
    ''' <summary>
    ''' Defaults to "5" after a reset. It is the only day count set by the reset.
    ''' </summary>
    Private v_dias_venc_presupuesto As String
    Private v_presupuesto_cambio_precios_sin_preguntar_si_esta_vencido As String
    Private v_mostrar_ean_facturador As String
    Private v_permitir_cambiar_importe_recibo_en_cv As String
    Private v_mostrar_col_unidades_x_bulto_en_listados_stock As String
    Private v_preguntar_si_actualiza_precios_en_pedidos As String
    Private v_mostrar_ean As String
    ''' <summary>
    ''' Also left out of the reset, so it keeps its previous value across calls to
    ''' nuevaConfiguracionSistema.
    ''' </summary>
    Private v_habilitar_controles_de_facturacion_en_remitos_ventas As String


    ''' <summary>
    ''' Assigns defaults field by field, in no grouped order. It returns nothing and leaves
    ''' MensajedeError alone. The values fall into four kinds: "True" for six options, "False" for a
    ''' group of flags, digit text for a few counts, and empty text for most of the rest. Any field
    ''' it does not name keeps whatever it held before, for example the identifier and the two CUIT
    ''' options.
    ''' </summary>
    Public Sub nuevaConfiguracionSistema()
        v_mostrar_ean = "False"
        v_preguntar_si_actualiza_precios_en_pedidos = "False"
        v_mostrar_col_unidades_x_bulto_en_listados_stock = "False"
        v_actualizar_costos_formulas_automatico_en_producto_producido = "False"
        ' Of the three solo_facturar_iva_ options, only this one gets "True". The cero and
        ' veintiuno variants get empty text further down.
        v_solo_facturar_iva_estandar = "True"
        v_permitir_cambiar_importe_recibo_en_cv = "True"
        v_mostrar_ean_facturador = "False"
        ' Worked example: after a reset this holds "5". Calling setdias_venc_presupuesto("10")
        ' changes it to "10", and calling the reset again puts "5" back.
        v_dias_venc_presupuesto = "5"
        v_presupuesto_cambio_precios_sin_preguntar_si_esta_vencido = "False"
        v_mostrar_col_nom_fan_primero_clientes = "False"
        v_identificar_usuario_al_recibir = "False"
        v_mostrar_nro_recibo_pda = "False"
        v_mostrar_saldo_dolares_cta_cte_clientes = "False"
        v_fk_id_moneda_alta_cv = ""
        v_actualiza_numero_recibo_automatico = "False"
        v_alta_cv_llevar_foco_al_producto = "False"
        v_cambiar_nombre_impresora_redireccionada = "False"
        v_controlar_items_de_pedidos_al_remitar = "False"
        v_controlar_items_de_pedidos_al_facturar = "False"
        v_presupuestos_imprimir_por_situacion_iva = "False"
        v_facturar_remito_tomar_importe_seteado_en_remito = "False"
        v_advertir_comprobantes_x_con_alicuota_iva = "False"
        v_bloquear_comprobantes_x_con_alicuota_iva = "False"
        ' Gets empty text while the options around it get "False". A reader that compares against
        ' "False" will not match this field after a reset.
        v_listado_stock_incluir_impuestos = ""
        ' Together with alertar_en_recibos_si_tiene_nc,
        ' facturar_pedido_tomar_importe_seteado_en_pedido and mostrar_stock_facturador, this is
        ' one of the few options the reset sets to "True".
        v_abm_productos_col_proveedor_comparativa = "True"
        v_alertar_en_recibos_si_tiene_nc = "True"
        v_tildar_stock_al_abrir_facturador_f_uno = "False"
        v_facturar_pedido_tomar_importe_seteado_en_pedido = "True"
        v_guardar_saldo_ctacte_en_recibo = "False"
        v_mostrar_stock_facturador = "True"
        v_en_cuentas_imputacion_sumar_ctacte = "False"
        v_advertir_si_cambia_desc_gral_cliente_al_facturar = "False"
        v_advertir_si_cambia_precio_producto_al_facturar = "False"
        v_avisar_no_dia_actual_en_carga_recibos = "False"
        v_pasar_pedido_facturado = "False"
        v_modo_solo_facturador_compras_y_caja = "False"
        ' These seven fields are String but receive the Boolean False. Implicit conversion stores
        ' the text "False", the same result as the quoted literals above.
        v_aplicar_descuento_items_en_conceptos_venta = False
        v_pedir_clave_nc_importe_producto_mayor = False
        v_imprime_qr = False
        v_identificar_usuario_al_facturar = False
        v_verificar_orden_compra_en_cv = False
        v_obligar_orden_compra_en_cv = False
        v_obligar_orden_compra_en_remito_venta = False
        ' afip_validacion_local and utilizar_tls12 return to "False" on a reset.
        v_afip_validacion_local = "False"
        v_utilizar_tls12 = "False"
        ' From here on, most options are reset to empty text instead of "False". A test for the
        ' exact text "True" treats "" and "False" alike, but a test for "False" does not.
        v_mostrar_imagenes_listas_precios = ""
        v_aplica_descuento_sobre_unitario_final = ""
        v_imprimir_cc_cuando_se_crean = ""
        v_mostrar_selector_actividades_facturador = ""
        v_permitir_actualizar_productos_por_precio_venta = ""
        v_ocultar_conceptos_en_ventas = ""
        v_utilizar_caja_preterminada_en_usuario = ""
        v_agregar_producto_doble_click_grilla_alta_venta = ""
        ' Both month limits start at "24". Their setters accept any text, so a non-numeric value
        ' would be stored as it is.
        v_comprobantes_posteriores_meses = "24"
        v_comprobantes_posteriores_meses_ctacte_clientes = "24"
        v_importe_minimo_fce = ""
        v_habilitar_modulo_garantias = ""
        v_cbu_fce = ""
        v_alias_cbu_fce = ""
        v_mostrar_columna_producto_sin_iva = ""
        v_mostrar_stock_productos_remotos = ""
        v_mostrar_stock_detalle_productos_remotos = ""
        v_mostrar_imagenes_productos_remotos = ""
        v_mostrar_imagenes_productos = ""
        v_solo_imprimir_primer_pagina_nc = ""
        v_preguntar_si_agrega_remito_transito_despues_de_venta = ""
        v_agregar_iva_costo_producto_listado_stock = ""
        v_agregar_iva_costo_producto_utilidad_bruta = ""
        v_descontar_pendientes_automatico = ""
        v_advertir_producto_sin_stock_al_facturar = ""
        v_permitir_facturacion_productos_sin_stock = ""
        v_conceptos_unitario_final_no_aplica = ""
        v_habilitar_busqueda_rapida_productos = ""
        v_resaltar_productos_en_promocion = ""
        v_permitir_facturacion_por_lotes = ""
        v_recibos_detalla_items_cv = ""
        v_tls_habilitado = ""
        v_admite_ordenes_produccion = ""
        v_actualizar_costos_formulas_automatico = ""
        v_utilizar_descuento_valor_declarado_remitos = ""
        v_recibos_utilizar_saldos_sin_imputar_recibos_nuevos = ""
        v_pagos_utilizar_saldos_sin_imputar_pagos_nuevos = ""
        v_recibos_nuevos_imputacion_automatica = ""
        v_mantener_cantidad_facturador_en_uno = ""
        v_llevar_columna_obs_productos_mas_cerca = ""
        v_preguntar_conserva_datos_alta_compra = ""
        v_solo_facturar_iva_cero = ""
        v_solo_facturar_iva_veintiuno = ""
        v_modo_solo_facturador = ""
        v_modo_solo_facturador_y_caja = ""
        v_actualiza_costo_producto_en_compras_aplicando_descuento_pago_termino = ""
        v_enviar_por_email_recibos_cuando_se_crean = ""
        v_habilitar_busqueda_incremental = ""
        v_predeterminar_tab_productos_en_cv = ""
        v_fk_id_concepto_incluido = ""
        v_titulo_al_enviar_correos_electronicos_raz_soc = ""
        v_preguntar_si_elimina_remitos_compra = ""
        v_utilizar_marcas_rubros_en_pedidos_remotos = ""
        v_observaciones_remito_compra = ""
        v_identificarse_en_pedidos_remotos = ""
        v_descuenta_stock_remitos = ""
        v_descuenta_stock_facturas = ""
        v_suma_stock_facturas_compras = ""
        v_genera_asientos_contables = ""
        v_genera_asientos_contables_ctacte = ""
        v_cuerpo_correo = ""
        v_es_retencion_de_ganancias = ""
        v_permitir_agregar_comprobantes_no_validados = ""
        v_porcentaje_descuento_clientes_pago_termino = ""
        v_utilizar_busqueda_productos_en_cv = ""
        v_busqueda_clientes_proveedores_por_razon_social = ""
        v_es_tecla_cambio_ctcte_f10 = ""
        v_impresion_pagos_notas_creditos_como_imputacion = ""
        v_discriminar_notas_credito_en_total_recibo = ""
        v_presupuesto_agregar_impresion_detallada = ""
        v_verificar_orden_compra_en_remito_venta = ""
        v_comisiones_importe_bruto = ""
        ' These company fields are cleared on every reset, so any company data has to be set again
        ' after calling nuevaConfiguracionSistema.
        v_cuit_empresa = ""
        v_domicilio_empresa = ""
        v_cond_iva_empresa = ""


        v_mostrar_saldo_vencido_al_facturar = ""
        v_mostrar_saldo_al_facturar = ""
        v_validar_fecha_vencimiento_constancia = ""
        v_importe_maximo_sin_doc = ""
        v_clave_segundo_control_dias_credito = ""
        v_razon_social = ""
        v_clave_primer_control_dias_credito = ""
        v_aplicar_recibos_a_comprobantes = ""
        ' The server, authentication, account, password and sender fields all become empty text,
        ' leaving no partial SMTP setup behind.
        v_servidor_smtp = ""
        v_autentificacion_requerida_smtp = ""
        v_nombre_cuenta_smtp = ""
        v_contrasena_smtp = ""
        v_cuenta_correo = ""
        v_frecuencia_actualizacion_tareas = ""
        v_nro_suc_factura = ""
        v_nro_suc_remito = ""
        v_nro_suc_remito_transito = ""
        v_nro_suc_pago = ""
        v_nro_suc_recibo = ""
        v_diferencia_valida = ""
        v_cant_copias_factura = ""
        v_cant_copias_remito = ""
        v_cant_copias_remito_transito = ""
        v_cant_copias_pago = ""
        v_cant_copias_recibo = ""
        v_cant_decimales_compras = ""
        v_cant_decimales_resto = ""
        v_cant_copias_comprobante_x = ""
        v_aplica_porcentaje_descuento_clientes = ""
        v_cant_items_factura = ""
        v_direccion_correo_contador = ""
        v_aplicar_pagos_a_comprobantes = ""
        v_aplicar_cuentas_a_pagos = ""
        v_aplicar_cuentas_a_recibos = ""
        v_importe_unitario_neto = ""
        v_redondear_precios_productos = ""
        v_observaciones_presupuesto = ""
        v_nota_presupuesto = ""
        v_comprobante_ventas_nuevos_imputacion_automatica = ""
        v_comprobante_compras_nuevos_imputacion_automatica = ""
        v_fecha_tope = ""
        v_inluir_presentacion_en_cv = ""
        v_ssl_habilitado = ""
        v_tiempo_espera = ""
        v_puerto_smtp = ""
        v_tipo_redondeo = ""
        v_preguntar_si_actualiza_costo_producto_en_compras = ""
        v_utilizar_solo_conceptos_estandares_en_ventas = ""
        v_imprimir_recibos_cuando_se_crean = ""
        v_discontinuar_productos_con_stock_cero = ""
        v_fec_ini_actividades = ""
        v_ib_empresa = ""
        v_nombre_fantasia_empresa = ""
        v_boton_alta_editar_producto_aceptar_predeterminado = ""
        v_pie_comprobante_venta = ""
        v_es_agente_de_percepcion = ""
        v_cero_iva_items_comprobante_x = ""
        v_traer_obs_clientes_remitos_ventas = ""
        v_mantener_cliente_al_facturar = ""
        v_facturar_buscar_clientes_nombre_fantasia = ""
        ' Set to "0" instead of empty text, so a numeric conversion of this field right after a
        ' reset succeeds.
        v_cantidad_items_impresion_reducida_comprobantes_ventas = "0"
        v_agregar_correo_electronico_cco = ""
        v_direccion_correo_cco = ""
        v_actualizar_cantidad_bultos_remitos_ventas = ""
        v_utilizar_signo_opuesto_desc_general_cv = ""
        v_ocultar_notas_credito_ctacte_clientes = ""
        v_es_retencion_inluida_e_total_a_pagar = ""

        v_pedidos_remotos = ""
        v_validar_items_facturas_ventas_iva_veintiuno = ""
        v_permitir_agrupamiento_stock = ""
        v_mostrar_selector_tipo_producto_facturador = ""
        v_mostrar_selector_tipo_clientes_facturador = ""
        v_checkear_internet_mediante_ping = ""

        ' mostrar_stock_en_kgs gets "False", while the fields around it get empty text.
        v_mostrar_stock_en_kgs = "False"


        ' The reset ends here. Fields not listed above, such as the identifier, keep their values.
        v_mantener_datos_cheques_terceros = ""
        v_cerrar_ventana_imprimir_factura = ""
        v_cargar_producto_selector_facturacion = ""
    End Sub

    ''' <summary>
    ''' Returns the field as it is: Nothing on a fresh instance, and "" after limpiarMensajedeError.
    ''' </summary>
    Function getMensajedeError() As String
        Return MensajedeError
    End Function

    ''' <summary>
    ''' Sets empty text rather than Nothing, so after this call the getter's result can be used with
    ''' string methods without a null reference.
    ''' </summary>
    Public Sub limpiarMensajedeError()
        MensajedeError = ""
    End Sub

    ''' <summary>
    ''' Like every setter in this class, it copies the argument with no trimming, case folding or
    ''' validation. "true" and "True" are stored as different text, and Nothing is stored as
    ''' Nothing.
    ''' </summary>
    Public Sub setmostrar_ean(mostrar_ean As String)
        v_mostrar_ean = mostrar_ean
    End Sub

    ''' <summary>
    ''' The reset sets this to "False". A value set here survives only until the next call to
    ''' nuevaConfiguracionSistema.
    ''' </summary>
    Public Sub setpreguntar_si_actualiza_precios_en_pedidos(preguntar_si_actualiza_precios_en_pedidos As String)
        v_preguntar_si_actualiza_precios_en_pedidos = preguntar_si_actualiza_precios_en_pedidos
    End Sub

    ''' <summary>
    ''' Separate from actualizar_costos_formulas_automatico: setting this one does not change that
    ''' field, which the reset leaves as empty text.
    ''' </summary>
    Public Sub setactualizar_costos_formulas_automatico_en_producto_producido(actualizar_costos_formulas_automatico_en_producto_producido As String)
        v_actualizar_costos_formulas_automatico_en_producto_producido = actualizar_costos_formulas_automatico_en_producto_producido
    End Sub

    ''' <summary>
    ''' Defaults to "False". A caller passing a Boolean instead gets its text form through implicit
    ''' conversion.
    ''' </summary>
    Public Sub setmostrar_col_unidades_x_bulto_en_listados_stock(mostrar_col_unidades_x_bulto_en_listados_stock As String)
        v_mostrar_col_unidades_x_bulto_en_listados_stock = mostrar_col_unidades_x_bulto_en_listados_stock
    End Sub

    ''' <summary>
    ''' Independent of the mostrar_ean field. Each has its own setter and its own "False" default.
    ''' </summary>
    Public Sub setmostrar_ean_facturador(mostrar_ean_facturador As String)
        v_mostrar_ean_facturador = mostrar_ean_facturador
    End Sub

    ''' <summary>
    ''' Does not clear the iva_cero or iva_veintiuno options. Several of the three can hold "True"
    ''' at the same time if callers set them that way.
    ''' </summary>
    Public Sub setsolo_facturar_iva_estandar(solo_facturar_iva_estandar As String)
        v_solo_facturar_iva_estandar = solo_facturar_iva_estandar
    End Sub

    ''' <summary>
    ''' This option defaults to "True", so this setter is how callers turn it off, for example by
    ''' passing "False".
    ''' </summary>
    Public Sub setpermitir_cambiar_importe_recibo_en_cv(permitir_cambiar_importe_recibo_en_cv As String)
        v_permitir_cambiar_importe_recibo_en_cv = permitir_cambiar_importe_recibo_en_cv
    End Sub

    ''' <summary>
    ''' Stored as text exactly as given. Passing "7" gives "7", and a non-number is accepted just
    ''' the same.
    ''' </summary>
    Public Sub setdias_venc_presupuesto(dias_venc_presupuesto As String)
        v_dias_venc_presupuesto = dias_venc_presupuesto
    End Sub

    ''' <summary>
    ''' Defaults to "False". It is kept apart from dias_venc_presupuesto, which holds the day count.
    ''' </summary>
    Public Sub setpresupuesto_cambio_precios_sin_preguntar_si_esta_vencido(presupuesto_cambio_precios_sin_preguntar_si_esta_vencido As String)
        v_presupuesto_cambio_precios_sin_preguntar_si_esta_vencido = presupuesto_cambio_precios_sin_preguntar_si_esta_vencido
    End Sub

    Public Sub setmostrar_col_nom_fan_primero_clientes(mostrar_col_nom_fan_primero_clientes As String)
        v_mostrar_col_nom_fan_primero_clientes = mostrar_col_nom_fan_primero_clientes
    End Sub

    Public Sub setalta_cv_llevar_foco_al_producto(alta_cv_llevar_foco_al_producto As String)
        v_alta_cv_llevar_foco_al_producto = alta_cv_llevar_foco_al_producto
    End Sub

    Public Sub setcambiar_nombre_impresora_redireccionada(cambiar_nombre_impresora_redireccionada As String)
        v_cambiar_nombre_impresora_redireccionada = cambiar_nombre_impresora_redireccionada
    End Sub

    ''' <summary>
    ''' The remitar and facturar checks are separate fields. Setting one leaves the other as it was,
    ''' and both reset to "False".
    ''' </summary>
    Public Sub setcontrolar_items_de_pedidos_al_remitar(controlar_items_de_pedidos_al_remitar As String)
        v_controlar_items_de_pedidos_al_remitar = controlar_items_de_pedidos_al_remitar
    End Sub

    Public Sub setcontrolar_items_de_pedidos_al_facturar(controlar_items_de_pedidos_al_facturar As String)
        v_controlar_items_de_pedidos_al_facturar = controlar_items_de_pedidos_al_facturar
    End Sub

    Public Sub setfacturar_remito_tomar_importe_seteado_en_remito(facturar_remito_tomar_importe_seteado_en_remito As String)
        v_facturar_remito_tomar_importe_seteado_en_remito = facturar_remito_tomar_importe_seteado_en_remito
    End Sub

    ''' <summary>
    ''' The advertir and bloquear options for comprobantes X are independent. Both can be "True" at
    ''' once, and deciding between them is left to the reader.
    ''' </summary>
    Public Sub setadvertir_comprobantes_x_con_alicuota_iva(advertir_comprobantes_x_con_alicuota_iva As String)
        v_advertir_comprobantes_x_con_alicuota_iva = advertir_comprobantes_x_con_alicuota_iva
    End Sub

    Public Sub setbloquear_comprobantes_x_con_alicuota_iva(bloquear_comprobantes_x_con_alicuota_iva As String)
        v_bloquear_comprobantes_x_con_alicuota_iva = bloquear_comprobantes_x_con_alicuota_iva
    End Sub

    ''' <summary>
    ''' This option defaults to "True", one of the six defaults of that kind.
    ''' </summary>
    Public Sub setabm_productos_col_proveedor_comparativa(abm_productos_col_proveedor_comparativa As String)
        v_abm_productos_col_proveedor_comparativa = abm_productos_col_proveedor_comparativa
    End Sub


    ''' <summary>
    ''' Also defaults to "True" after a reset.
    ''' </summary>
    Public Sub setalertar_en_recibos_si_tiene_nc(alertar_en_recibos_si_tiene_nc As String)
        v_alertar_en_recibos_si_tiene_nc = alertar_en_recibos_si_tiene_nc
    End Sub

    Public Sub settildar_stock_al_abrir_facturador_f_uno(tildar_stock_al_abrir_facturador_f_uno As String)
        v_tildar_stock_al_abrir_facturador_f_uno = tildar_stock_al_abrir_facturador_f_uno
    End Sub

    ''' <summary>
    ''' Defaults to "True". The facturar_remito counterpart defaults to "False".
    ''' </summary>
    Public Sub setfacturar_pedido_tomar_importe_seteado_en_pedido(facturar_pedido_tomar_importe_seteado_en_pedido As String)
        v_facturar_pedido_tomar_importe_seteado_en_pedido = facturar_pedido_tomar_importe_seteado_en_pedido
    End Sub

    Public Sub setguardar_saldo_ctacte_en_recibo(guardar_saldo_ctacte_en_recibo As String)
        v_guardar_saldo_ctacte_en_recibo = guardar_saldo_ctacte_en_recibo
    End Sub

    ''' <summary>
    ''' Defaults to "True", unlike the similar stock option tildar_stock_al_abrir_facturador_f_uno,
    ''' which defaults to "False".
    ''' </summary>
    Public Sub setmostrar_stock_facturador(mostrar_stock_facturador As String)
        v_mostrar_stock_facturador = mostrar_stock_facturador
    End Sub

    ''' <summary>
    ''' This option resets to empty text, unlike most options nearby. Until this setter runs after a
    ''' reset, it holds neither "True" nor "False".
    ''' </summary>
    Public Sub setlistado_stock_incluir_impuestos(listado_stock_incluir_impuestos As String)
        v_listado_stock_incluir_impuestos = listado_stock_incluir_impuestos
    End Sub

    Public Sub seten_cuentas_imputacion_sumar_ctacte(en_cuentas_imputacion_sumar_ctacte As String)
        v_en_cuentas_imputacion_sumar_ctacte = en_cuentas_imputacion_sumar_ctacte
    End Sub

    Public Sub setadvertir_si_cambia_desc_gral_cliente_al_facturar(advertir_si_cambia_desc_gral_cliente_al_facturar As String)
        v_advertir_si_cambia_desc_gral_cliente_al_facturar = advertir_si_cambia_desc_gral_cliente_al_facturar
    End Sub

    Public Sub setavisar_no_dia_actual_en_carga_recibos(avisar_no_dia_actual_en_carga_recibos As String)
        v_avisar_no_dia_actual_en_carga_recibos = avisar_no_dia_actual_en_carga_recibos
    End Sub

    Public Sub setpasar_pedido_facturado(pasar_pedido_facturado As String)
        v_pasar_pedido_facturado = pasar_pedido_facturado
    End Sub

    ''' <summary>
    ''' The parameter is a String, while the reset writes the Boolean False into the same field.
    ''' Both routes end up as the text "False" or whatever text was passed.
    ''' </summary>
    Public Sub setaplicar_descuento_items_en_conceptos_venta(aplicar_descuento_items_en_conceptos_venta As String)
        v_aplicar_descuento_items_en_conceptos_venta = aplicar_descuento_items_en_conceptos_venta
    End Sub

    ''' <summary>
    ''' The facturar and recibir identification options are separate. The first is reset through a
    ''' Boolean False and the second through "False", and both end as the same text.
    ''' </summary>
    Public Sub setidentificar_usuario_al_facturar(identificar_usuario_al_facturar As String)
        v_identificar_usuario_al_facturar = identificar_usuario_al_facturar
    End Sub

    Public Sub setidentificar_usuario_al_recibir(identificar_usuario_al_recibir As String)
        v_identificar_usuario_al_recibir = identificar_usuario_al_recibir
    End Sub

    ''' <summary>
    ''' Defaults to "False". This setter only stores the text. It does not contact anything or
    ''' change any other field.
    ''' </summary>
    Public Sub setafip_validacion_local(afip_validacion_local As String)
        v_afip_validacion_local = afip_validacion_local
    End Sub

    Public Sub setpedir_clave_nc_importe_producto_mayor(pedir_clave_nc_importe_producto_mayor As String)
        v_pedir_clave_nc_importe_producto_mayor = pedir_clave_nc_importe_producto_mayor
    End Sub

    ''' <summary>
    ''' Stores the text only. Nothing in this setter changes how a connection is made. The reset
    ''' sets it back to "False".
    ''' </summary>
    Public Sub setutilizar_tls12(utilizar_tls12 As String)
        v_utilizar_tls12 = utilizar_tls12
    End Sub

    Public Sub setmostrar_imagenes_listas_precios(mostrar_imagenes_listas_precios As String)
        v_mostrar_imagenes_listas_precios = mostrar_imagenes_listas_precios
    End Sub

    Public Sub setaplica_descuento_sobre_unitario_final(aplica_descuento_sobre_unitario_final As String)
        v_aplica_descuento_sobre_unitario_final = aplica_descuento_sobre_unitario_final
    End Sub

    ''' <summary>
    ''' The selectors for tipo de producto, tipo de clientes and actividades each have their own
    ''' field, and all three reset to empty text.
    ''' </summary>
    Public Sub setmostrar_selector_tipo_producto_facturador(mostrar_selector_tipo_producto_facturador As String)
        v_mostrar_selector_tipo_producto_facturador = mostrar_selector_tipo_producto_facturador
    End Sub

    Public Sub setmostrar_selector_tipo_clientes_facturador(mostrar_selector_tipo_clientes_facturador As String)
        v_mostrar_selector_tipo_clientes_facturador = mostrar_selector_tipo_clientes_facturador
    End Sub

    Public Sub setocultar_conceptos_en_ventas(ocultar_conceptos_en_ventas As String)
        v_ocultar_conceptos_en_ventas = ocultar_conceptos_en_ventas
    End Sub

    Public Sub setmostrar_selector_actividades_facturador(mostrar_selector_actividades_facturador As String)
        v_mostrar_selector_actividades_facturador = mostrar_selector_actividades_facturador
    End Sub

    Public Sub setagregar_producto_doble_click_grilla_alta_venta(agregar_producto_doble_click_grilla_alta_venta As String)
        v_agregar_producto_doble_click_grilla_alta_venta = agregar_producto_doble_click_grilla_alta_venta
    End Sub

    ''' <summary>
    ''' Worked example: setcomprobantes_posteriores_meses("12") changes only this field to "12". The
    ''' ctacte_clientes variant stays "24".
    ''' </summary>
    Public Sub setcomprobantes_posteriores_meses(comprobantes_posteriores_meses As String)
        v_comprobantes_posteriores_meses = comprobantes_posteriores_meses
    End Sub

    Public Sub setcomprobantes_posteriores_meses_ctacte_clientes(comprobantes_posteriores_meses_ctacte_clientes As String)
        v_comprobantes_posteriores_meses_ctacte_clientes = comprobantes_posteriores_meses_ctacte_clientes
    End Sub

    ''' <summary>
    ''' Amounts are kept as the text given, so the decimal separator is whatever the caller used.
    ''' "1500,50" and "1500.50" are stored as different values.
    ''' </summary>
    Public Sub setimporte_minimo_fce(importe_minimo_fce As String)
        v_importe_minimo_fce = importe_minimo_fce
    End Sub

    Public Sub setutilizar_caja_preterminada_en_usuario(utilizar_caja_preterminada_en_usuario As String)
        v_utilizar_caja_preterminada_en_usuario = utilizar_caja_preterminada_en_usuario
    End Sub

    Public Sub sethabilitar_modulo_garantias(habilitar_modulo_garantias As String)
        v_habilitar_modulo_garantias = habilitar_modulo_garantias
    End Sub

    ''' <summary>
    ''' The alias and the CBU are separate fields. Setting one does not fill in or clear the other,
    ''' and the reset empties both.
    ''' </summary>
    Public Sub setalias_cbu_fce(alias_cbu_fce As String)
        v_alias_cbu_fce = alias_cbu_fce
    End Sub

    Public Sub setcbu_fce(cbu_fce As String)
        v_cbu_fce = cbu_fce
    End Sub


    ''' <summary>
    ''' Resets to empty text. As with every setter here, a later call to nuevaConfiguracionSistema
    ''' overwrites the value stored by this call.
    ''' </summary>
    Public Sub setimprimir_cc_cuando_se_crean(imprimir_cc_cuando_se_crean As String)
        v_imprimir_cc_cuando_se_crean = imprimir_cc_cuando_se_crean
    End Sub

End Class
