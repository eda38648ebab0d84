-- Clientes, proveedores, pedidos, presupuestos y remitos. The tables its classes insert into, and those only they read.

CREATE TABLE clientes_tipos (
    id_cliente_tipo BIGSERIAL PRIMARY KEY,
    des_cliente_tipo TEXT
);
CREATE TABLE clientes_zonas (
    id_cliente_zona BIGSERIAL PRIMARY KEY,
    des_cliente_zona TEXT
);

CREATE TABLE items_remitos_compras (
    id_item_remito_compra BIGSERIAL PRIMARY KEY,
    can_item_remito_compra NUMERIC DEFAULT 0,
    fk_id_remito_compra BIGINT
);

CREATE TABLE clientes_descuentos_x_rubros (
    id_cliente_descuento_x_rubro BIGSERIAL PRIMARY KEY,
    fk_id_cliente BIGINT,
    porcentaje NUMERIC,
    fk_id_producto_marca BIGINT,
    fk_id_producto_tipo BIGINT,
    fk_id_producto_rubro BIGINT
);
CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    doc_cliente TEXT,
    nom_fan_cliente TEXT,
    raz_soc_cliente TEXT,
    calle_cliente TEXT,
    nro_casa_cliente TEXT,
    piso_cliente TEXT,
    dpto_cliente TEXT,
    barrio_cliente TEXT,
    mail1_cliente TEXT,
    mail2_cliente TEXT,
    cp_cliente TEXT,
    loc_cliente TEXT,
    cel_cliente TEXT,
    fax_cliente TEXT,
    ib_cliente TEXT,
    fec_ing_cliente DATE,
    es_activo BOOLEAN,
    es_mipymes BOOLEAN,
    no_inlcuir_reportes_deudas BOOLEAN,
    bloquear_fac BOOLEAN,
    motivo_bloqueo_fac TEXT,
    tel_cliente TEXT,
    cont_cliente TEXT,
    fk_id_provincia BIGINT,
    fk_id_transporte BIGINT,
    fk_id_cliente_zona BIGINT,
    fk_id_cliente_tipo BIGINT,
    fk_id_tipo_documento BIGINT,
    fk_id_lista_precio BIGINT,
    fk_id_cliente_tipo_contribuyente_muni BIGINT,
    fk_id_condicion_venta BIGINT,
    web_cliente TEXT,
    obs_cliente TEXT,
    red_social_cliente TEXT,
    fec_nac_cliente DATE,
    pais_cliente TEXT,
    orden_cliente TEXT,
    porcentaje_descuento NUMERIC,
    porc_ganancia_cliente NUMERIC,
    fk_id_operario BIGINT,
    porcentaje_comision_recibos NUMERIC,
    porcentaje_comision_ventas NUMERIC,
    porcentaje_descuento_valor_declarado_rv NUMERIC,
    primer_control_dias_credito NUMERIC,
    segundo_control_dias_credito NUMERIC,
    horario_cliente TEXT,
    clave_cliente TEXT,
    fec_caducidad_desc_gral DATE,
    limite_credito NUMERIC,
    codigo_verificador_cliente TEXT,
    fec_vencimiento DATE,
    porcentaje_descuento_items NUMERIC,
    fk_id_tipo_comprobante_venta BIGINT,
    fk_id_tipo_iva BIGINT,
    des_cliente TEXT
);
CREATE TABLE clientes_domicilios (
    id_cliente_domicilio BIGSERIAL PRIMARY KEY,
    fk_id_cliente BIGINT,
    des_cliente_domicilio TEXT,
    calle_cliente TEXT,
    nro_casa_cliente TEXT,
    piso_cliente TEXT,
    dpto_cliente TEXT,
    barrio_cliente TEXT,
    mail1_cliente TEXT,
    cp_cliente TEXT,
    loc_cliente TEXT,
    cel_cliente TEXT,
    fk_id_provincia BIGINT,
    predeterminado BOOLEAN,
    predeterminado_remitos BOOLEAN,
    tel_cliente TEXT,
    clave_cliente TEXT
);
CREATE TABLE clientes_tipos_contribuyentes_muni (
    id_cliente_tipo_contribuyente_muni BIGSERIAL PRIMARY KEY,
    predeterminado BOOLEAN,
    des_cliente_tipo_contribuyente_muni TEXT,
    porc_alicuota_retencion NUMERIC,
    porc_alicuota_percepcion NUMERIC
);
CREATE TABLE clientes_visitas (
    id_cliente_visita BIGSERIAL PRIMARY KEY,
    fk_id_cliente BIGINT,
    fec_cliente_visita DATE,
    obs_cliente_visita TEXT
);
CREATE TABLE conceptos_presupuestos (
    id_concepto_presupuesto BIGSERIAL PRIMARY KEY,
    des_concepto_presupuesto TEXT
);
CREATE TABLE conceptos_remitos_transito (
    id_concepto_remito_transito BIGSERIAL PRIMARY KEY,
    des_concepto_remito_transito TEXT
);
CREATE TABLE conceptos_x_items_pedidos (
    id_concepto_x_item_pedido BIGSERIAL PRIMARY KEY,
    fk_id_concepto_venta BIGINT,
    fk_id_item_pedido BIGINT
);
CREATE TABLE conceptos_x_items_presupuesto (
    id_concepto_x_item_presupuesto BIGSERIAL PRIMARY KEY,
    fk_id_concepto_presupuesto BIGINT,
    fk_id_item_presupuesto BIGINT
);
CREATE TABLE conceptos_x_items_remitos_compras (
    id_concepto_x_item_remito_compra BIGSERIAL PRIMARY KEY,
    fk_id_concepto_compra BIGINT,
    fk_id_item_remito_compra BIGINT
);
CREATE TABLE conceptos_x_items_remitos_transito (
    id_concepto_x_item_remito_transito BIGSERIAL PRIMARY KEY,
    fk_id_concepto_remito_transito BIGINT,
    fk_id_item_remito_transito BIGINT
);
CREATE TABLE conceptos_x_items_remitos_ventas (
    id_concepto_x_item_remito_venta BIGSERIAL PRIMARY KEY,
    fk_id_concepto_venta BIGINT,
    fk_id_item_remito_venta BIGINT
);
CREATE TABLE condiciones_compra (
    id_condicion_compra BIGSERIAL PRIMARY KEY,
    des_condicion_compra TEXT,
    ctacte BOOLEAN,
    genera_cta_cte BOOLEAN,
    predeterminado BOOLEAN,
    dias_condicion_compra NUMERIC
);
CREATE TABLE condiciones_venta (
    id_condicion_venta BIGSERIAL PRIMARY KEY,
    des_condicion_venta TEXT,
    ctacte BOOLEAN,
    cargar_recibo_efectivo_automatico BOOLEAN,
    cargar_recibo_tarjeta_automatico BOOLEAN,
    advertir_venta_sin_descuento BOOLEAN,
    predeterminado BOOLEAN,
    dias_condicion_venta NUMERIC
);
CREATE TABLE ctas_ctes_clientes_temp (
    id_cta_cte_cliente_temp BIGSERIAL PRIMARY KEY,
    fecha_comp DATE,
    fecha_venc DATE,
    fecha_generacion TIMESTAMP,
    letra TEXT,
    tipo TEXT,
    importe NUMERIC,
    saldo NUMERIC,
    id_tipo BIGINT,
    nro_comprobante NUMERIC,
    nro_suc_comprobante NUMERIC,
    fk_id_cliente BIGINT
);
CREATE TABLE items_pedidos (
    id_item_pedido BIGSERIAL PRIMARY KEY,
    can_item_pedido NUMERIC,
    porc_iva_item_pedido NUMERIC,
    imp_neto_item_pedido NUMERIC,
    imp_int_item_pedido NUMERIC,
    porc_desc_item_pedido NUMERIC,
    fk_id_pedido BIGINT
);
CREATE TABLE items_presupuesto (
    id_item_presupuesto BIGSERIAL PRIMARY KEY,
    can_item_presupuesto NUMERIC,
    porc_iva_item_presupuesto NUMERIC,
    imp_neto_item_presupuesto NUMERIC,
    imp_int_item_presupuesto NUMERIC,
    porc_desc_item_presupuesto NUMERIC,
    fk_id_presupuesto BIGINT
);
CREATE TABLE items_remitos_transito (
    id_item_remito_transito BIGSERIAL PRIMARY KEY,
    can_item_remito_transito NUMERIC,
    bul_item_remito_transito NUMERIC,
    imp_item_remito_transito NUMERIC,
    fk_id_remito_transito BIGINT
);
CREATE TABLE items_remitos_ventas (
    id_item_remito_venta BIGSERIAL PRIMARY KEY,
    can_item_remito_venta NUMERIC,
    bul_item_remito_venta NUMERIC,
    imp_item_remito_venta NUMERIC,
    fk_id_remito_venta BIGINT,
    costo_item_remito_venta NUMERIC
);
CREATE TABLE log_pedidos_remotos (
    id_log_pedido_remoto BIGSERIAL PRIMARY KEY,
    fec_log TIMESTAMP,
    tipo_log TEXT,
    fk_id_cliente BIGINT
);
CREATE TABLE pedidos (
    id_pedido BIGSERIAL PRIMARY KEY,
    fec_pedido TIMESTAMP,
    fec_fac_pedido TIMESTAMP,
    nro_pedido NUMERIC,
    nro_suc_pedido NUMERIC,
    repetir_dia NUMERIC,
    repetir BOOLEAN,
    orden_compra_pedido TEXT,
    nro_remito TEXT,
    estado_pedido TEXT,
    fec_estado_pedido TIMESTAMP,
    obs_pedido TEXT,
    nota_pedido TEXT,
    es_remoto BOOLEAN,
    porc_desc_pedido NUMERIC,
    fk_id_tipo_comprobante_venta BIGINT,
    fk_id_producto_deposito BIGINT,
    fk_id_operario BIGINT,
    fk_id_vendedor BIGINT,
    fk_id_transporte BIGINT,
    fk_id_tipo_pedido BIGINT,
    fk_id_cliente_domicilio BIGINT,
    fk_id_cliente BIGINT,
    fk_id_condicion_venta BIGINT,
    fec_leido_pedido TIMESTAMP,
    fk_id_operario_leido BIGINT,
    fk_id_comprobante_venta BIGINT
);
CREATE TABLE pedidos_carrito (
    id_pedido_carrito BIGSERIAL PRIMARY KEY,
    fec_pedido TIMESTAMP,
    imp_int_pedido NUMERIC,
    porc_desc_pedido NUMERIC,
    porc_iva_pedido NUMERIC,
    imp_neto_pedido NUMERIC,
    fk_id_producto BIGINT,
    fk_id_cliente BIGINT,
    can_pedido NUMERIC
);
CREATE TABLE presupuestos (
    id_presupuesto BIGSERIAL PRIMARY KEY,
    fec_presupuesto DATE,
    fec_vig_presupuesto DATE,
    fec_cambio_estado_presupuesto TIMESTAMP,
    cliente_presupuesto TEXT,
    obs_presupuesto TEXT,
    nota_presupuesto TEXT,
    sumarizar_presupuesto BOOLEAN,
    stock BOOLEAN,
    porc_desc_presupuesto NUMERIC,
    estado_presupuesto TEXT,
    fec_recordatorio_presupuesto TIMESTAMP,
    des_recordatorio_presupuesto TEXT,
    fk_id_moneda BIGINT,
    fk_id_operario BIGINT
);
CREATE TABLE presupuestos_adjuntos (
    id_presupuesto_adjunto BIGSERIAL PRIMARY KEY,
    path_presupuesto_adjunto TEXT,
    fk_id_presupuesto BIGINT
);
CREATE TABLE presupuestos_x_clientes (
    id_presupuesto_x_cliente BIGSERIAL PRIMARY KEY,
    fk_id_cliente BIGINT,
    fk_id_presupuesto BIGINT
);
CREATE TABLE productos_x_items_pedidos (
    id_producto_x_item_pedido BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_item_pedido BIGINT
);
CREATE TABLE productos_x_items_presupuestos (
    id_producto_x_item_presupuesto BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_item_presupuesto BIGINT
);
CREATE TABLE productos_x_items_remitos_compras (
    id_producto_x_item_remito_compra BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_item_remito_compra BIGINT
);
CREATE TABLE productos_x_items_remitos_transito (
    id_producto_x_item_remito_transito BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_item_remito_transito BIGINT
);
CREATE TABLE productos_x_items_remitos_ventas (
    id_producto_x_item_remito_venta BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_pedido BIGINT,
    fk_id_item_remito_venta BIGINT
);
CREATE TABLE proveedores (
    id_proveedor BIGSERIAL PRIMARY KEY,
    cuit_proveedor TEXT,
    nom_fan_proveedor TEXT,
    raz_soc_proveedor TEXT,
    calle_proveedor TEXT,
    nro_casa_proveedor TEXT,
    piso_proveedor TEXT,
    dpto_proveedor TEXT,
    barrio_proveedor TEXT,
    mail1_proveedor TEXT,
    mail2_proveedor TEXT,
    cbu_proveedor TEXT,
    cbu_tit_proveedor TEXT,
    cbu_doc_proveedor TEXT,
    cp_proveedor TEXT,
    loc_proveedor TEXT,
    prov_proveedor TEXT,
    cel_proveedor TEXT,
    fax_proveedor TEXT,
    ib_proveedor TEXT,
    fec_ing_proveedor DATE,
    tel_proveedor TEXT,
    cont1_proveedor TEXT,
    cont2_proveedor TEXT,
    web_proveedor TEXT,
    obs_proveedor TEXT,
    es_activo BOOLEAN,
    incluir_en_reportes_de_deudas BOOLEAN,
    incluir_deuda_en_situacion BOOLEAN,
    genera_retencion_ganancia BOOLEAN,
    porcentaje_descuento_pago_termino NUMERIC,
    porc_bon_1_proveedor NUMERIC,
    porc_bon_2_proveedor NUMERIC,
    porc_bon_3_proveedor NUMERIC,
    porc_bon_4_proveedor NUMERIC,
    porc_bon_total_escalonado_proveedor NUMERIC,
    fk_id_tipo_comprobante_compra BIGINT,
    fk_id_transporte BIGINT,
    fk_id_plan_de_cuenta BIGINT,
    fk_id_tipo_documento BIGINT,
    fk_id_condicion_compra BIGINT,
    fk_id_retencion_ganancia_alicuota BIGINT,
    fk_id_proveedor_viajante BIGINT,
    fk_id_cuenta_imputacion_item_compra BIGINT,
    fk_id_tipo_iva BIGINT
);
CREATE TABLE proveedores_viajantes (
    id_proveedor_viajante BIGSERIAL PRIMARY KEY,
    info_proveedor_viajante TEXT,
    des_proveedor_viajante TEXT
);
CREATE TABLE remitos_compras (
    id_remito_compra BIGSERIAL PRIMARY KEY,
    fec_remito_compra TIMESTAMP,
    nro_remito_compra NUMERIC,
    nro_suc_remito_compra NUMERIC,
    obs_remito_compra TEXT,
    suma_stock BOOLEAN,
    estado_remito_compra TEXT,
    fk_id_producto_deposito BIGINT,
    fk_id_proveedor BIGINT
);
CREATE TABLE remitos_transito (
    id_remito_transito BIGSERIAL PRIMARY KEY,
    fec_remito_transito TIMESTAMP,
    nro_remito_transito NUMERIC,
    nro_suc_remito_transito NUMERIC,
    obs_remito_transito TEXT,
    des_destinatario_remito_transito TEXT,
    dir_destinatario_remito_transito TEXT,
    sit_iva_destinatario_remito_transito TEXT,
    doc_destinatario_remito_transito TEXT,
    stock BOOLEAN,
    tipo_bulto_remito_transito TEXT,
    orden_compra_remito_transito TEXT,
    factura_de_venta TEXT,
    fk_id_producto_deposito BIGINT,
    fk_id_transporte BIGINT,
    valor_declarado NUMERIC,
    cantidad_bultos NUMERIC,
    es_ingreso BOOLEAN,
    fk_id_operario BIGINT
);
CREATE TABLE remitos_ventas (
    id_remito_venta BIGSERIAL PRIMARY KEY,
    fec_remito_venta TIMESTAMP,
    nro_remito_venta NUMERIC,
    nro_suc_remito_venta NUMERIC,
    obs_remito_venta TEXT,
    nota_remito_venta TEXT,
    estado_remito_venta TEXT,
    descuenta_stock BOOLEAN,
    tipo_bulto_remito_venta TEXT,
    orden_compra_remito_venta TEXT,
    factura_de_venta TEXT,
    turno_entrega TEXT,
    fk_id_producto_deposito BIGINT,
    fk_id_transporte BIGINT,
    valor_declarado NUMERIC,
    cantidad_bultos NUMERIC,
    fk_id_operario BIGINT,
    fk_id_cliente_domicilio BIGINT,
    fk_id_cliente BIGINT,
    es_ingreso BOOLEAN,
    nro_proyecto NUMERIC
);
CREATE TABLE transportes (
    id_transporte BIGSERIAL PRIMARY KEY,
    des_transporte TEXT,
    tel_transporte TEXT,
    dir_transporte TEXT,
    loc_transporte TEXT,
    obs_transporte TEXT,
    prov_transporte TEXT
);
CREATE TABLE tipos_pedidos (
    id_tipo_pedido BIGSERIAL PRIMARY KEY,
    des_tipo_pedido TEXT,
    es_ctacte BOOLEAN,
    es_activo BOOLEAN
);
-- The order type config.ini names (IDTipoPedido=1): orders are numbered within their type.
INSERT INTO tipos_pedidos (des_tipo_pedido, es_ctacte, es_activo) VALUES ('Pedido remoto', True, True);
CREATE TABLE provincias (
    id_provincia BIGSERIAL PRIMARY KEY,
    des_provincia TEXT,
    cod_provincia NUMERIC,
    en_uso BOOLEAN
);
-- Read only by clsClientes.getClientesImportar_DataSet (SELECT *), a staging table for imports.
CREATE TABLE temp (
    id_temp BIGSERIAL PRIMARY KEY
);
