-- Catálogo, precios, stock y configuración. The tables its classes insert into, and those only they read.

CREATE TABLE productos_marcas (
    id_producto_marca BIGSERIAL PRIMARY KEY,
    des_producto_marca TEXT,
    porc_precio_producto_marca NUMERIC DEFAULT 0
);

CREATE TABLE productos_rubros (
    id_producto_rubro BIGSERIAL PRIMARY KEY,
    des_producto_rubro TEXT,
    porc_precio_producto_rubro NUMERIC DEFAULT 0
);
CREATE TABLE productos_tipos (
    id_producto_tipo BIGSERIAL PRIMARY KEY,
    des_producto_tipo TEXT,
    es_materia_prima BOOLEAN DEFAULT False,
    incluir_compras BOOLEAN DEFAULT True,
    incluir_ventas BOOLEAN DEFAULT True
);
INSERT INTO productos_tipos (des_producto_tipo) VALUES ('General');
-- Only read by the library (clsProductos_Unidades_de_Medidas).
CREATE TABLE productos_unidades_de_medidas (
    id_producto_unidad_de_medida BIGSERIAL PRIMARY KEY,
    cod_producto_unidad_de_medida TEXT,
    des_producto_unidad_de_medida TEXT,
    habilitado BOOLEAN DEFAULT True
);
INSERT INTO productos_unidades_de_medidas (cod_producto_unidad_de_medida, des_producto_unidad_de_medida) VALUES ('7', 'Unidades');
CREATE TABLE monedas (
    id_moneda BIGSERIAL PRIMARY KEY,
    des_moneda TEXT,
    imp_moneda NUMERIC DEFAULT 1,
    imp_moneda_precio NUMERIC DEFAULT 1,
    es_predeterminada BOOLEAN DEFAULT False,
    cod_moneda TEXT
);
INSERT INTO monedas (des_moneda, imp_moneda, imp_moneda_precio, es_predeterminada) VALUES ('Pesos', 1, 1, True);
CREATE TABLE listas_precios (
    id_lista_precio BIGSERIAL PRIMARY KEY,
    des_lista_precio TEXT,
    porc_lista_precio NUMERIC DEFAULT 0,
    utiliza_porc_producto BOOLEAN DEFAULT False,
    utiliza_porc_iva BOOLEAN DEFAULT False,
    utiliza_importes_manuales BOOLEAN DEFAULT False,
    lista_predeterminada BOOLEAN DEFAULT False
);
INSERT INTO listas_precios (des_lista_precio, porc_lista_precio, lista_predeterminada) VALUES ('Lista General', 0, True);
CREATE TABLE productos (
    id_producto BIGSERIAL PRIMARY KEY,
    des_producto TEXT,
    cod_producto TEXT,
    pre_producto TEXT,
    obs_producto TEXT,
    ubi_producto TEXT,
    ean_producto TEXT,
    nomenclatura_ncm TEXT,
    imagen_producto TEXT,
    costo_producto NUMERIC DEFAULT 0,
    fec_ult_producto_costo TIMESTAMP,
    fec_ult_producto_costo_comparativa TIMESTAMP,
    porc_gan_producto NUMERIC DEFAULT 0,
    porc_iva_producto NUMERIC DEFAULT 0,
    discontinuado BOOLEAN DEFAULT False,
    incluir_en_listas_precios BOOLEAN DEFAULT True,
    incluir_en_carro_compras BOOLEAN DEFAULT True,
    visado BOOLEAN DEFAULT False,
    fk_id_actividad_liquidacion_dgr BIGINT,
    fk_id_actividad_liquidacion_iva BIGINT,
    fk_id_plan_de_cuenta BIGINT,
    fk_id_cuenta_imputacion_item_venta BIGINT,
    fk_id_moneda BIGINT,
    fk_id_producto_unidad_de_medida BIGINT,
    fk_id_alicuota_iva BIGINT,
    fk_id_producto_marca BIGINT,
    fk_id_producto_tipo BIGINT,
    fk_id_producto_rubro BIGINT,
    fk_id_proveedor BIGINT,
    fk_id_tributo BIGINT DEFAULT 0,
    imp_tributo NUMERIC DEFAULT 0,
    cant_unidades_x_envase NUMERIC DEFAULT 1,
    agrupar_stock BOOLEAN DEFAULT False,
    cod_agrupamiento_stock TEXT,
    incluir_en_comparativa BOOLEAN DEFAULT False,
    cod_comparativa TEXT,
    costo_comparativa NUMERIC DEFAULT 0,
    peso_producto NUMERIC DEFAULT 0,
    longitud_producto NUMERIC DEFAULT 0,
    orden_lista_precio INTEGER DEFAULT 0,
    stock_temporal NUMERIC DEFAULT 0,
    stock_temporal_detalle TEXT,
    stock_minimo_producto NUMERIC DEFAULT 0,
    stock_ideal_producto NUMERIC DEFAULT 0
);
-- Every setting of clsConfiguracionSistema (its getters and actualizarConfiguracion_Sistema).
CREATE TABLE configuracion_sistema (
    id_configuracion_sistema BIGINT PRIMARY KEY,
    abm_productos_col_proveedor_comparativa BOOLEAN DEFAULT False,
    actualiza_costo_producto_compras_aplicando_desc_pago_termino BOOLEAN DEFAULT False,
    actualiza_numero_recibo_automatico BOOLEAN DEFAULT False,
    actualizar_cantidad_bultos_remitos_ventas BOOLEAN DEFAULT False,
    actualizar_costos_formulas_automatico BOOLEAN DEFAULT False,
    actualizar_costos_formulas_automatico_en_producto_producido BOOLEAN DEFAULT False,
    admite_ordenes_produccion BOOLEAN DEFAULT False,
    advertir_cuit_en_afip_al_facturar BOOLEAN DEFAULT False,
    advertir_comprobantes_x_con_alicuota_iva BOOLEAN DEFAULT False,
    advertir_producto_sin_stock_al_facturar BOOLEAN DEFAULT False,
    advertir_si_cambia_desc_gral_cliente_al_facturar BOOLEAN DEFAULT False,
    advertir_si_cambia_precio_producto_al_facturar BOOLEAN DEFAULT False,
    afip_validacion_local BOOLEAN DEFAULT False,
    agregar_correo_electronico_cco BOOLEAN DEFAULT False,
    agregar_iva_costo_producto_listado_stock BOOLEAN DEFAULT False,
    agregar_iva_costo_producto_utilidad_bruta BOOLEAN DEFAULT False,
    agregar_producto_doble_click_grilla_alta_venta BOOLEAN DEFAULT False,
    alertar_en_recibos_si_tiene_nc BOOLEAN DEFAULT False,
    alias_cbu_fce TEXT DEFAULT '',
    alta_cv_llevar_foco_al_producto BOOLEAN DEFAULT False,
    aplica_descuento_sobre_unitario_final BOOLEAN DEFAULT False,
    aplica_porcentaje_descuento_clientes BOOLEAN DEFAULT False,
    aplicar_cuentas_a_pagos BOOLEAN DEFAULT False,
    aplicar_cuentas_a_recibos BOOLEAN DEFAULT False,
    aplicar_descuento_items_en_conceptos_venta BOOLEAN DEFAULT False,
    aplicar_pagos_a_comprobantes TEXT DEFAULT 'False',
    aplicar_recibos_a_comprobantes TEXT DEFAULT 'False',
    autentificacion_requerida_smtp TEXT DEFAULT 'False',
    avisar_no_dia_actual_en_carga_recibos BOOLEAN DEFAULT False,
    bloquear_comprobantes_x_con_alicuota_iva BOOLEAN DEFAULT False,
    boton_alta_editar_producto_aceptar_predeterminado BOOLEAN DEFAULT False,
    busqueda_clientes_proveedores_por_razon_social BOOLEAN DEFAULT False,
    cambiar_nombre_impresora_redireccionada BOOLEAN DEFAULT False,
    cant_copias_comprobante_x INTEGER DEFAULT 1,
    cant_copias_factura INTEGER DEFAULT 1,
    cant_copias_pago INTEGER DEFAULT 1,
    cant_copias_recibo INTEGER DEFAULT 1,
    cant_copias_remito INTEGER DEFAULT 1,
    cant_copias_remito_transito INTEGER DEFAULT 1,
    cant_decimales_compras INTEGER DEFAULT 2,
    cant_decimales_resto INTEGER DEFAULT 2,
    cant_items_factura INTEGER DEFAULT 10,
    cantidad_items_impresion_reducida_comprobantes_ventas INTEGER DEFAULT 0,
    cargar_producto_selector_facturacion BOOLEAN DEFAULT False,
    cbu_fce TEXT DEFAULT '',
    cero_iva_items_comprobante_x BOOLEAN DEFAULT False,
    cerrar_ventana_imprimir_factura BOOLEAN DEFAULT False,
    checkear_internet_mediante_ping BOOLEAN DEFAULT False,
    clave_primer_control_dias_credito TEXT DEFAULT '',
    clave_segundo_control_dias_credito TEXT DEFAULT '',
    comisiones_importe_bruto BOOLEAN DEFAULT False,
    comprobante_compras_nuevos_imputacion_automatica BOOLEAN DEFAULT False,
    comprobante_ventas_nuevos_imputacion_automatica BOOLEAN DEFAULT False,
    comprobantes_posteriores_meses INTEGER DEFAULT 0,
    comprobantes_posteriores_meses_ctacte_clientes INTEGER DEFAULT 0,
    conceptos_unitario_final_no_aplica BOOLEAN DEFAULT False,
    cond_iva_empresa TEXT DEFAULT '',
    contrasena_smtp TEXT DEFAULT '',
    controlar_items_de_pedidos_al_facturar BOOLEAN DEFAULT False,
    controlar_items_de_pedidos_al_remitar BOOLEAN DEFAULT False,
    cuenta_correo TEXT DEFAULT '',
    cuerpo_correo TEXT DEFAULT '',
    cuit_empresa TEXT DEFAULT '',
    descontar_pendientes_automatico BOOLEAN DEFAULT False,
    descuenta_stock_facturas BOOLEAN DEFAULT False,
    descuenta_stock_remitos BOOLEAN DEFAULT False,
    dias_venc_presupuesto INTEGER DEFAULT 15,
    diferencia_valida NUMERIC DEFAULT 0,
    direccion_correo_cco TEXT DEFAULT '',
    direccion_correo_contador TEXT DEFAULT '',
    discontinuar_productos_con_stock_cero BOOLEAN DEFAULT False,
    discriminar_notas_credito_en_total_recibo BOOLEAN DEFAULT False,
    domicilio_empresa TEXT DEFAULT '',
    en_cuentas_imputacion_sumar_ctacte BOOLEAN DEFAULT False,
    enviar_por_email_recibos_cuando_se_crean BOOLEAN DEFAULT False,
    es_agente_de_percepcion BOOLEAN DEFAULT False,
    es_retencion_de_ganancias BOOLEAN DEFAULT False,
    es_retencion_inluida_e_total_a_pagar BOOLEAN DEFAULT False,
    es_tecla_cambio_ctcte_f10 BOOLEAN DEFAULT False,
    facturar_buscar_clientes_nombre_fantasia BOOLEAN DEFAULT False,
    facturar_pedido_tomar_importe_seteado_en_pedido BOOLEAN DEFAULT False,
    facturar_remito_tomar_importe_seteado_en_remito BOOLEAN DEFAULT False,
    fec_ini_actividades DATE DEFAULT '2000-01-01',
    fecha_tope DATE DEFAULT '2000-01-01',
    fk_id_concepto_incluido INTEGER DEFAULT 0,
    fk_id_moneda_alta_cv BIGINT DEFAULT 1,
    genera_asientos_contables BOOLEAN DEFAULT False,
    genera_asientos_contables_ctacte BOOLEAN DEFAULT False,
    guardar_saldo_ctacte_en_recibo BOOLEAN DEFAULT False,
    habilitar_busqueda_incremental BOOLEAN DEFAULT False,
    habilitar_busqueda_rapida_productos BOOLEAN DEFAULT False,
    habilitar_controles_de_facturacion_en_remitos_ventas BOOLEAN DEFAULT False,
    habilitar_modulo_garantias BOOLEAN DEFAULT False,
    ib_empresa TEXT DEFAULT '',
    identificar_usuario_al_facturar BOOLEAN DEFAULT False,
    identificar_usuario_al_recibir BOOLEAN DEFAULT False,
    identificarse_en_pedidos_remotos BOOLEAN DEFAULT True,
    importe_maximo_sin_doc NUMERIC DEFAULT 0,
    importe_minimo_fce NUMERIC DEFAULT 0,
    importe_unitario_neto BOOLEAN DEFAULT False,
    impresion_pagos_notas_creditos_como_imputacion BOOLEAN DEFAULT False,
    imprime_qr BOOLEAN DEFAULT False,
    imprimir_cc_cuando_se_crean BOOLEAN DEFAULT False,
    imprimir_recibos_cuando_se_crean BOOLEAN DEFAULT False,
    inluir_presentacion_en_cv BOOLEAN DEFAULT False,
    listado_stock_incluir_impuestos BOOLEAN DEFAULT False,
    llevar_columna_obs_productos_mas_cerca BOOLEAN DEFAULT False,
    mantener_cantidad_facturador_en_uno BOOLEAN DEFAULT False,
    mantener_cliente_al_facturar BOOLEAN DEFAULT False,
    mantener_datos_cheques_terceros BOOLEAN DEFAULT False,
    modo_solo_facturador BOOLEAN DEFAULT False,
    modo_solo_facturador_compras_y_caja BOOLEAN DEFAULT False,
    modo_solo_facturador_y_caja BOOLEAN DEFAULT False,
    mostrar_col_nom_fan_primero_clientes BOOLEAN DEFAULT False,
    mostrar_col_unidades_x_bulto_en_listados_stock BOOLEAN DEFAULT False,
    mostrar_columna_producto_sin_iva BOOLEAN DEFAULT True,
    mostrar_ean BOOLEAN DEFAULT False,
    mostrar_ean_facturador BOOLEAN DEFAULT False,
    mostrar_imagenes_listas_precios BOOLEAN DEFAULT False,
    mostrar_imagenes_productos BOOLEAN DEFAULT False,
    mostrar_imagenes_productos_remotos BOOLEAN DEFAULT True,
    mostrar_nro_recibo_pda BOOLEAN DEFAULT False,
    mostrar_saldo_al_facturar BOOLEAN DEFAULT False,
    mostrar_saldo_dolares_cta_cte_clientes BOOLEAN DEFAULT False,
    mostrar_saldo_vencido_al_facturar BOOLEAN DEFAULT False,
    mostrar_selector_actividades_facturador BOOLEAN DEFAULT False,
    mostrar_selector_tipo_clientes_facturador BOOLEAN DEFAULT False,
    mostrar_selector_tipo_producto_facturador BOOLEAN DEFAULT False,
    mostrar_stock_detalle_productos_remotos BOOLEAN DEFAULT False,
    mostrar_stock_en_kgs BOOLEAN DEFAULT False,
    mostrar_stock_facturador BOOLEAN DEFAULT False,
    mostrar_stock_productos_remotos BOOLEAN DEFAULT False,
    nombre_cuenta_smtp TEXT DEFAULT '',
    nombre_fantasia_empresa TEXT DEFAULT 'Empresa de prueba',
    nota_presupuesto TEXT DEFAULT '',
    nro_suc_factura INTEGER DEFAULT 1,
    nro_suc_pago INTEGER DEFAULT 1,
    nro_suc_recibo INTEGER DEFAULT 1,
    nro_suc_remito INTEGER DEFAULT 1,
    nro_suc_remito_transito INTEGER DEFAULT 1,
    obligar_orden_compra_en_cv BOOLEAN DEFAULT False,
    obligar_orden_compra_en_remito_venta BOOLEAN DEFAULT False,
    observaciones_presupuesto TEXT DEFAULT '',
    observaciones_remito_compra TEXT DEFAULT '',
    ocultar_conceptos_en_ventas BOOLEAN DEFAULT False,
    ocultar_notas_credito_ctacte_clientes BOOLEAN DEFAULT False,
    pagos_utilizar_saldos_sin_imputar_pagos_nuevos BOOLEAN DEFAULT False,
    pasar_pedido_facturado BOOLEAN DEFAULT False,
    pedidos_remotos BOOLEAN DEFAULT True,
    pedir_clave_nc_importe_producto_mayor BOOLEAN DEFAULT False,
    permitir_actualizar_productos_por_precio_venta BOOLEAN DEFAULT False,
    permitir_agregar_comprobantes_no_validados BOOLEAN DEFAULT False,
    permitir_agrupamiento_stock BOOLEAN DEFAULT False,
    permitir_cambiar_importe_recibo_en_cv BOOLEAN DEFAULT False,
    permitir_facturacion_por_lotes BOOLEAN DEFAULT False,
    permitir_facturacion_productos_sin_stock BOOLEAN DEFAULT False,
    pie_comprobante_venta TEXT DEFAULT '',
    porcentaje_descuento_clientes_pago_termino NUMERIC DEFAULT 0,
    predeterminar_tab_productos_en_cv BOOLEAN DEFAULT False,
    preguntar_conserva_datos_alta_compra BOOLEAN DEFAULT False,
    preguntar_si_actualiza_costo_producto_en_compras BOOLEAN DEFAULT False,
    preguntar_si_actualiza_precios_en_pedidos BOOLEAN DEFAULT False,
    preguntar_si_agrega_remito_transito_despues_de_venta BOOLEAN DEFAULT False,
    preguntar_si_elimina_remitos_compra BOOLEAN DEFAULT False,
    presupuesto_agregar_impresion_detallada BOOLEAN DEFAULT False,
    presupuesto_cambio_precios_sin_preguntar_si_esta_vencido BOOLEAN DEFAULT False,
    presupuestos_imprimir_por_situacion_iva BOOLEAN DEFAULT False,
    puerto_smtp INTEGER DEFAULT 25,
    razon_social TEXT DEFAULT 'Empresa de prueba',
    recibos_detalla_items_cv BOOLEAN DEFAULT False,
    recibos_nuevos_imputacion_automatica BOOLEAN DEFAULT False,
    recibos_utilizar_saldos_sin_imputar_recibos_nuevos BOOLEAN DEFAULT False,
    redondear_precios_productos BOOLEAN DEFAULT False,
    resaltar_productos_en_promocion BOOLEAN DEFAULT False,
    servidor_smtp TEXT DEFAULT '',
    solo_facturar_iva_cero BOOLEAN DEFAULT False,
    solo_facturar_iva_estandar BOOLEAN DEFAULT False,
    solo_facturar_iva_veintiuno BOOLEAN DEFAULT False,
    solo_imprimir_primer_pagina_nc BOOLEAN DEFAULT False,
    ssl_habilitado BOOLEAN DEFAULT False,
    suma_stock_facturas_compras BOOLEAN DEFAULT False,
    tiempo_espera INTEGER DEFAULT 100000,
    tildar_stock_al_abrir_facturador_f_uno BOOLEAN DEFAULT False,
    tipo_redondeo TEXT DEFAULT 'Centecimal',
    titulo_al_enviar_correos_electronicos_raz_soc BOOLEAN DEFAULT False,
    tls_habilitado BOOLEAN DEFAULT False,
    traer_obs_clientes_remitos_ventas BOOLEAN DEFAULT False,
    utilizar_busqueda_productos_en_cv BOOLEAN DEFAULT False,
    utilizar_caja_preterminada_en_usuario BOOLEAN DEFAULT False,
    utilizar_descuento_valor_declarado_remitos BOOLEAN DEFAULT False,
    utilizar_marcas_rubros_en_pedidos_remotos BOOLEAN DEFAULT True,
    utilizar_signo_opuesto_desc_general_cv BOOLEAN DEFAULT False,
    utilizar_solo_conceptos_estandares_en_ventas BOOLEAN DEFAULT False,
    utilizar_tls12 BOOLEAN DEFAULT False,
    validar_fecha_vencimiento_constancia BOOLEAN DEFAULT False,
    validar_items_facturas_ventas_iva_veintiuno BOOLEAN DEFAULT False,
    verificar_cuit_en_afip_al_facturar BOOLEAN DEFAULT False,
    verificar_orden_compra_en_cv BOOLEAN DEFAULT False,
    verificar_orden_compra_en_remito_venta BOOLEAN DEFAULT False
);
-- The one settings row every getter and actualizarConfiguracion_Sistema work on.
INSERT INTO configuracion_sistema (id_configuracion_sistema) VALUES (1);
-- Report settings: one row, read and written by clsConfiguracionInformes.
CREATE TABLE configuracion_informes (
    id_configuracion_informes BIGINT PRIMARY KEY,
    total_vendido TEXT DEFAULT 'False',
    correo_informes_gi1 TEXT DEFAULT '',
    correo_informes_gi2 TEXT DEFAULT '',
    hora_informes_gi TEXT DEFAULT '08:00',
    enviar_iva_ventas_compras BOOLEAN DEFAULT False,
    enviar_informe_dia_anterior BOOLEAN DEFAULT False,
    ventas_separadas_por_puntos_ventas BOOLEAN DEFAULT False,
    top_cinco_ventas_diarias BOOLEAN DEFAULT False,
    total_pagado BOOLEAN DEFAULT False,
    top_diez_clientes_mensuales BOOLEAN DEFAULT False,
    ventas_agrupadas_por_vendedor BOOLEAN DEFAULT False,
    incluir_iva BOOLEAN DEFAULT False,
    total_cobrado BOOLEAN DEFAULT False,
    total_comprado BOOLEAN DEFAULT False
);
INSERT INTO configuracion_informes (id_configuracion_informes) VALUES (1);
CREATE TABLE sucursales (
    id_sucursal BIGSERIAL PRIMARY KEY,
    nro_sucursal INTEGER,
    obs_sucursal TEXT,
    impresora_sucursal TEXT,
    reporte_a_sucursal TEXT,
    reporte_b_sucursal TEXT,
    reporte_m_sucursal TEXT,
    reporte_c_sucursal TEXT,
    reporte_x_sucursal TEXT,
    es_bono_fiscal BOOLEAN DEFAULT False,
    es_cai BOOLEAN DEFAULT False,
    es_factura_linea BOOLEAN DEFAULT False,
    es_factura_electronica BOOLEAN DEFAULT False,
    es_fiscal BOOLEAN DEFAULT False
);
CREATE TABLE monedas_historicos (
    id_moneda_historico BIGSERIAL PRIMARY KEY,
    des_moneda TEXT,
    fk_id_moneda BIGINT,
    fk_id_operario BIGINT,
    imp_moneda NUMERIC DEFAULT 0,
    imp_moneda_precio NUMERIC DEFAULT 0,
    fec_moneda_historico TIMESTAMP,
    es_predeterminada BOOLEAN DEFAULT False
);
CREATE TABLE productos_en_listas_precios (
    id_producto_en_lista_precio BIGSERIAL PRIMARY KEY,
    fec_producto_en_lista_precio TIMESTAMP,
    porc_producto_en_lista_precio NUMERIC DEFAULT 0,
    imp_producto_en_lista_precio NUMERIC DEFAULT 0,
    des_producto_en_lista_precio TEXT,
    fk_id_lista_precio BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_en_listas_precios_historicos (
    id_producto_en_lista_precio_historico BIGSERIAL PRIMARY KEY,
    fec_producto_en_lista_precio_historico TIMESTAMP,
    porc_producto_en_lista_precio_historico NUMERIC DEFAULT 0,
    imp_producto_en_lista_precio_historico NUMERIC DEFAULT 0,
    des_producto_en_lista_precio_historico TEXT,
    fk_id_lista_precio BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_costos (
    id_producto_costo BIGSERIAL PRIMARY KEY,
    fec_producto_costo TIMESTAMP,
    imp_producto_costo NUMERIC DEFAULT 0,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_costos_comparativos (
    id_producto_costo_comparativo BIGSERIAL PRIMARY KEY,
    fec_producto_costo_comparativo TIMESTAMP,
    imp_producto_costo_comparativo NUMERIC DEFAULT 0,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_costos_por_proveedor (
    id_producto_costo_por_proveedor BIGSERIAL PRIMARY KEY,
    fec_vig_producto_costo_por_proveedor TIMESTAMP,
    cod_producto_costo_por_proveedor TEXT,
    des_producto_costo_por_proveedor TEXT,
    obs_producto_costo_por_proveedor TEXT,
    es_activo BOOLEAN DEFAULT False,
    costo_unit_producto_costo_por_proveedor NUMERIC DEFAULT 0,
    fk_id_proveedor BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_depositos (
    id_producto_deposito BIGSERIAL PRIMARY KEY,
    des_producto_deposito TEXT,
    es_predeterminado_produccion BOOLEAN DEFAULT False,
    es_predeterminado_materia_prima BOOLEAN DEFAULT False
);
-- The deposit config.ini names (IDDeposito=1) for the program's orders.
INSERT INTO productos_depositos (des_producto_deposito) VALUES ('Depósito central');
CREATE TABLE productos_stocks (
    id_producto_stock BIGSERIAL PRIMARY KEY,
    stock_producto NUMERIC DEFAULT 0,
    fk_id_producto_deposito BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_stock_depositos (
    id_producto_stock_deposito BIGSERIAL PRIMARY KEY,
    stock_minimo_deposito NUMERIC DEFAULT 0,
    stock_ideal_deposito NUMERIC DEFAULT 0,
    fk_id_producto_deposito BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_ajustes_stock (
    id_producto_ajuste_stock BIGSERIAL PRIMARY KEY,
    fec_producto_ajuste_stock TIMESTAMP,
    can_producto_ajuste_stock NUMERIC DEFAULT 0,
    des_producto_ajuste_stock TEXT,
    es_ctacte BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_transferencias_stock (
    id_producto_transferencia_stock BIGSERIAL PRIMARY KEY,
    fec_producto_transferencia_stock TIMESTAMP,
    can_producto_transferencia_stock NUMERIC DEFAULT 0,
    costo_producto_transferencia_stock NUMERIC DEFAULT 0,
    es_ctacte BOOLEAN DEFAULT False,
    fk_id_operario BIGINT,
    fk_id_producto_deposito_destino BIGINT,
    fk_id_producto_deposito_origen BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_demanda_no_satisfecha (
    id_producto_demanda_no_satisfecha BIGSERIAL PRIMARY KEY,
    fec_producto_demanda_no_satisfecha TIMESTAMP,
    can_producto_demanda_no_satisfecha NUMERIC DEFAULT 0,
    fk_id_cliente BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_pendientes_clientes (
    id_producto_pendiente_cliente BIGSERIAL PRIMARY KEY,
    fec_producto_pendiente_cliente TIMESTAMP,
    estado_producto_pendiente_cliente TEXT,
    obs_producto_pendiente_cliente TEXT,
    can_producto_pendiente_cliente NUMERIC DEFAULT 0,
    fk_id_cliente BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_formulas (
    id_producto_formula BIGSERIAL PRIMARY KEY,
    fec_ult_act_producto_formula TIMESTAMP,
    can_producto_formula NUMERIC DEFAULT 0,
    obs_producto_formula TEXT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE productos_formulas_items (
    id_producto_formula_item BIGSERIAL PRIMARY KEY,
    fec_ult_act_producto_formula_item TIMESTAMP,
    can_producto_formula_item NUMERIC DEFAULT 0,
    obs_producto_formula_item TEXT,
    porc_iva_producto_formula_item NUMERIC DEFAULT 0,
    imp_neto_producto_formula_item NUMERIC DEFAULT 0,
    item_producto_formula_item INTEGER,
    fk_id_producto BIGINT,
    fk_id_producto_formula BIGINT
);
CREATE TABLE ordenes_produccion (
    id_orden_produccion BIGSERIAL PRIMARY KEY,
    fec_orden_produccion TIMESTAMP,
    fec_carga_orden_produccion TIMESTAMP,
    fec_cambio_estado_orden_produccion TIMESTAMP,
    nro_orden_produccion INTEGER,
    can_orden_produccion NUMERIC DEFAULT 0,
    estado_orden_produccion TEXT,
    es_ctacte BOOLEAN DEFAULT False,
    obs_orden_produccion TEXT,
    fk_id_producto_deposito BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto BIGINT,
    can_producto_formula NUMERIC DEFAULT 0
);
CREATE TABLE ordenes_produccion_items (
    id_orden_produccion_item BIGSERIAL PRIMARY KEY,
    can_orden_produccion_item NUMERIC DEFAULT 0,
    item_orden_produccion_item INTEGER,
    porc_iva_orden_produccion_item NUMERIC DEFAULT 0,
    imp_neto_orden_produccion_item NUMERIC DEFAULT 0,
    obs_orden_produccion_item TEXT,
    fk_id_producto_deposito BIGINT,
    fk_id_orden_produccion BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE promociones (
    id_promocion BIGSERIAL PRIMARY KEY,
    ini_promocion TIMESTAMP,
    fin_promocion TIMESTAMP,
    des_promocion TEXT,
    fk_id_operario BIGINT,
    obs_promocion TEXT
);
CREATE TABLE productos_x_promociones (
    id_producto_x_promocion BIGSERIAL PRIMARY KEY,
    can_producto_x_promocion NUMERIC DEFAULT 0,
    obs_producto_x_promocion TEXT,
    imp_neto_producto_x_promocion NUMERIC DEFAULT 0,
    fk_id_promocion BIGINT,
    fk_id_producto BIGINT
);

-- clsUtilidades.EnviarMail reads its SMTP settings from this single-row table.
