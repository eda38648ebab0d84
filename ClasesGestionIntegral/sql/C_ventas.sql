-- Ventas: comprobantes, notas, percepciones, tributos, IVA. The tables its classes insert into, and those only they read.

-- Sale vouchers and their parts

CREATE TABLE comprobantes_ventas (
    id_comprobante_venta BIGSERIAL PRIMARY KEY,
    fec_comprobante_venta TIMESTAMP,
    fec_contab_comprobante_venta TIMESTAMP,
    fec_venc_comprobante_venta TIMESTAMP,
    nro_comprobante_venta BIGINT,
    nro_suc_comprobante_venta BIGINT,
    estado_comprobante_venta TEXT,
    pago_comprobante_venta TEXT,
    nro_remito_comprobante_venta TEXT,
    orden_compra_comprobante_venta TEXT,
    obs_comprobante_venta TEXT,
    nota_comprobante_venta TEXT,
    stock BOOLEAN,
    incluir_en_reparto BOOLEAN,
    visado BOOLEAN,
    estadistica BOOLEAN,
    genera_cta_cte BOOLEAN,
    porcentaje_comision NUMERIC,
    porc_desc_comprobante_venta NUMERIC,
    imp_moneda_comprobante_venta NUMERIC,
    fk_id_moneda BIGINT,
    fk_id_provincia BIGINT,
    fk_id_producto_deposito BIGINT,
    fk_id_operario BIGINT,
    fk_id_vendedor BIGINT,
    fk_id_tipo_comprobante_venta BIGINT,
    fk_id_cliente_domicilio BIGINT,
    fk_id_cliente BIGINT,
    fk_id_condicion_venta BIGINT
);
CREATE TABLE items_comprobantes_ventas (
    id_item_comprobante_venta BIGSERIAL PRIMARY KEY,
    can_item_comprobante_venta NUMERIC,
    porc_iva_item_comprobante_venta NUMERIC,
    imp_neto_item_comprobante_venta NUMERIC,
    imp_int_item_comprobante_venta NUMERIC,
    costo_item_comprobante_venta NUMERIC,
    imp_moneda_costo_item_comprobante_venta NUMERIC,
    porc_desc_item_comprobante_venta NUMERIC,
    resaltar_item BOOLEAN,
    fk_id_alicuota_iva BIGINT,
    fk_id_tributo BIGINT,
    fk_id_actividad_liquidacion_dgr BIGINT,
    fk_id_actividad_liquidacion_iva BIGINT,
    fk_id_comprobante_venta BIGINT,
    fk_id_cuenta_imputacion_item_venta BIGINT,
    fk_id_plan_de_cuenta BIGINT
);
CREATE TABLE productos_x_items_comprobantes_ventas (
    id_producto_x_item_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_pedido BIGINT,
    fk_id_item_comprobante_venta BIGINT
);
CREATE TABLE conceptos_x_items_comprobantes_ventas (
    id_concepto_x_item_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_concepto_venta BIGINT,
    fk_id_item_comprobante_venta BIGINT
);
CREATE TABLE items_clientes_comprobantes_ventas (
    id_item_cliente_comprobante_venta BIGSERIAL PRIMARY KEY,
    can_item_cliente_comprobante_venta NUMERIC,
    porc_iva_item_cliente_comprobante_venta NUMERIC,
    imp_neto_item_cliente_comprobante_venta NUMERIC,
    fec_caducidad_item_cliente_comprobante_venta TIMESTAMP,
    fk_id_cliente BIGINT
);
CREATE TABLE productos_x_items_clientes_comprobantes_ventas (
    id_producto_x_item_cliente_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_producto BIGINT,
    fk_id_item_cliente_comprobante_venta BIGINT
);
CREATE TABLE conceptos_x_items_clientes_comprobantes_ventas (
    id_concepto_x_item_cliente_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_concepto_venta BIGINT,
    fk_id_item_cliente_comprobante_venta BIGINT
);
CREATE TABLE conceptos_variables_x_items_clientes_comprobantes_ventas (
    id_concepto_variable_x_item_cliente_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_concepto_venta_variable BIGINT,
    fk_id_item_cliente_comprobante_venta BIGINT
);
CREATE TABLE percepciones (
    id_percepcion BIGSERIAL PRIMARY KEY,
    habilitado BOOLEAN,
    des_percepcion TEXT
);
CREATE TABLE percepciones_x_comprobantes_ventas (
    id_percepcion_x_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_comprobante_venta BIGINT,
    porc_alicuota NUMERIC,
    imp_percepcion NUMERIC,
    anio_aplicacion INTEGER,
    nro_percepcion INTEGER,
    fk_id_percepcion BIGINT,
    imp_base_imponible NUMERIC
);
CREATE TABLE tributos_tipos (
    id_tributo_tipo BIGSERIAL PRIMARY KEY,
    cod_tributo_tipo TEXT,
    des_tributo_tipo TEXT
);
CREATE TABLE tributos (
    id_tributo BIGSERIAL PRIMARY KEY,
    des_tributo TEXT,
    es_activo BOOLEAN,
    fk_id_plan_de_cuenta BIGINT,
    fk_id_tributo_tipo BIGINT
);
CREATE TABLE comprobantes_ventas_relacionados (
    id_comprobante_venta_relacionado BIGSERIAL PRIMARY KEY,
    fk_id_comprobante_venta BIGINT,
    fk_id_comprobante_relacionado BIGINT,
    nro BIGINT,
    nro_suc BIGINT,
    nro_tipo_afip BIGINT,
    fecha TIMESTAMP,
    tipo TEXT
);
CREATE TABLE comprobantes_ventas_vencidos (
    id_comprobante_venta_vencido BIGSERIAL PRIMARY KEY,
    fec_comprobante_venta TIMESTAMP,
    fec_contab_comprobante_venta TIMESTAMP,
    nro_comprobante_venta_desde BIGINT,
    nro_comprobante_venta_hasta BIGINT,
    nro_suc_comprobante_venta BIGINT,
    fk_id_operario BIGINT,
    fk_id_tipo_comprobante_venta BIGINT
);
-- Electronic vouchers

CREATE TABLE comprobantes_ventas_electronicos (
    id_comprobante_venta_electronico BIGSERIAL PRIMARY KEY,
    fec_servicio_desde TIMESTAMP,
    fec_servicio_hasta TIMESTAMP,
    fec_pago TIMESTAMP,
    cbu_emisor TEXT,
    alias_cbu_emisor TEXT,
    tipo_fce TEXT,
    es_comprobante_rechazado TEXT,
    cae TEXT,
    fec_cae TIMESTAMP,
    error TEXT,
    fk_id_moneda BIGINT,
    fk_id_comprobante_venta BIGINT,
    fk_id_concepto_incluido BIGINT
);
CREATE TABLE tickets_de_acceso_afip (
    id_ticket_de_acceso_afip BIGSERIAL PRIMARY KEY,
    token TEXT,
    sign TEXT,
    nro_punto_venta INTEGER,
    servicio TEXT,
    uniqueid TEXT,
    generationtime TEXT,
    expirationtime TEXT
);
CREATE TABLE tipos_fce (
    id_tipo_fce BIGSERIAL PRIMARY KEY,
    des_tipo_fce TEXT,
    cod_tipo_fce TEXT,
    en_uso BOOLEAN
);
CREATE TABLE conceptos_incluidos (
    id_concepto_incluido BIGSERIAL PRIMARY KEY,
    cod_concepto_incluido TEXT,
    des_concepto_incluido TEXT,
    dias_vencimiento_servicio INTEGER,
    habilitado BOOLEAN,
    es_servicio BOOLEAN
);
-- Credit notes and MiPyME debit notes

CREATE TABLE notas_creditos_ventas (
    id_nota_credito_venta BIGSERIAL PRIMARY KEY,
    fk_id_comprobante_venta BIGINT,
    fk_id_comprobante_nota_credito_venta BIGINT,
    en_recibo BOOLEAN
);
CREATE TABLE notas_debitos_ventas_mipymes (
    id_nota_debito_venta_mipyme BIGSERIAL PRIMARY KEY,
    fk_id_comprobante_venta BIGINT,
    fk_id_comprobante_nota_debito_venta BIGINT
);
-- Sales VAT book

CREATE TABLE libros_iva_venta (
    id_libro_iva_venta BIGSERIAL PRIMARY KEY,
    fec_libro_iva_venta TIMESTAMP,
    primer_nro_libro_iva_venta BIGINT,
    mes_libro_iva_venta INTEGER,
    ano_libro_iva_venta INTEGER,
    cant_hojas_libro_iva_venta INTEGER
);
-- Sale concepts and voucher types

CREATE TABLE conceptos_ventas (
    id_concepto_venta BIGSERIAL PRIMARY KEY,
    des_concepto_venta TEXT
);
CREATE TABLE conceptos_ventas_estandares (
    id_concepto_venta_estandar BIGSERIAL PRIMARY KEY,
    des_concepto_venta_estandar TEXT,
    iva_inluido BOOLEAN
);
CREATE TABLE conceptos_ventas_variables (
    id_concepto_venta_variable BIGSERIAL PRIMARY KEY,
    des_concepto_venta_variable TEXT,
    imp_neto_concepto_venta_variable NUMERIC,
    es_activo BOOLEAN
);
CREATE TABLE tipos_comprobantes_ventas (
    id_tipo_comprobante_venta BIGSERIAL PRIMARY KEY,
    des_tipo_comprobante_venta TEXT,
    letra TEXT,
    stock BOOLEAN,
    en_cuenta_corriente_suma BOOLEAN,
    es_nc BOOLEAN,
    es_nd BOOLEAN,
    es_fce BOOLEAN,
    es_ctacte BOOLEAN,
    es_recibo BOOLEAN,
    es_fiscal BOOLEAN,
    es_activo BOOLEAN,
    imprime BOOLEAN,
    se_incluye_en_libro_iva BOOLEAN,
    nro_comprobante_citiventas TEXT
);
-- Taxes and their tables

CREATE TABLE alicuotas_iva (
    id_alicuota_iva BIGSERIAL PRIMARY KEY,
    des_alicuota_iva TEXT,
    cod_alicuota_iva TEXT,
    imp_alicuota_iva NUMERIC,
    ventas BOOLEAN,
    compras BOOLEAN
);
CREATE TABLE actividades_liquidacion_iva (
    id_actividad_liquidacion_iva BIGSERIAL PRIMARY KEY,
    des_actividad_liquidacion_iva TEXT,
    cod_actividad_liquidacion_iva TEXT,
    activo BOOLEAN,
    predeterminada BOOLEAN
);
CREATE TABLE actividades_liquidacion_dgr (
    id_actividad_liquidacion_dgr BIGSERIAL PRIMARY KEY,
    des_actividad_liquidacion_dgr TEXT,
    cod_actividad_liquidacion_dgr TEXT,
    activo BOOLEAN,
    predeterminada BOOLEAN
);
CREATE TABLE tipos_documentos (
    id_tipo_documento BIGSERIAL PRIMARY KEY,
    des_tipo_documento TEXT,
    cod_tipo_documento TEXT,
    en_uso BOOLEAN,
    can_caracteres_tipo_documento NUMERIC
);

CREATE TABLE tipos_iva (
    id_tipo_iva BIGSERIAL PRIMARY KEY,
    des_tipo_iva TEXT,
    letra_comprobante_venta TEXT,
    tas_dif_iva NUMERIC,
    tas_gen_iva NUMERIC,
    requiere_cuit BOOLEAN,
    discrimina_iva NUMERIC
);
