-- Area C of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins
CREATE TABLE tipos_comprobantes_ventas (
    id_tipo_comprobante_venta BIGSERIAL PRIMARY KEY,
    des_tipo_comprobante_venta TEXT,
    es_nc BOOLEAN
);

CREATE TABLE comprobantes_ventas (
    id_comprobante_venta BIGSERIAL PRIMARY KEY,
    fec_comprobante_venta TIMESTAMP,
    fec_venc_comprobante_venta TIMESTAMP,
    nro_suc_comprobante_venta BIGINT,
    nro_comprobante_venta BIGINT,
    porc_desc_comprobante_venta NUMERIC,
    porcentaje_comision NUMERIC,
    estado_comprobante_venta TEXT,
    fk_id_tipo_comprobante_venta BIGINT,
    fk_id_cliente BIGINT,
    fk_id_condicion_venta BIGINT
);

CREATE TABLE items_comprobantes_ventas (
    fk_id_comprobante_venta BIGINT,
    can_item_comprobante_venta NUMERIC,
    imp_neto_item_comprobante_venta NUMERIC,
    porc_desc_item_comprobante_venta NUMERIC,
    porc_iva_item_comprobante_venta NUMERIC,
    imp_int_item_comprobante_venta NUMERIC
);

CREATE TABLE percepciones_x_comprobantes_ventas (
    fk_id_comprobante_venta BIGINT,
    imp_percepcion NUMERIC
);
