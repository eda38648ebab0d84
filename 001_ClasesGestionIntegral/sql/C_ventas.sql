-- Area C of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area B for joins
CREATE TABLE comprobantes_ventas (
    id_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_cliente BIGINT,
    estado_comprobante_venta TEXT,
    fec_comprobante_venta TIMESTAMP,
    fec_contab_comprobante_venta TIMESTAMP
);
CREATE TABLE conceptos_ventas (
    id_concepto_venta BIGSERIAL PRIMARY KEY,
    des_concepto_venta TEXT
);
CREATE TABLE tipos_documentos (
    id_tipo_documento BIGSERIAL PRIMARY KEY,
    des_tipo_documento TEXT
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
CREATE TABLE items_clientes_comprobantes_ventas (
    id_item_cliente_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_cliente BIGINT,
    fec_caducidad_item_cliente_comprobante_venta TIMESTAMP,
    can_item_cliente_comprobante_venta NUMERIC,
    imp_neto_item_cliente_comprobante_venta NUMERIC,
    porc_iva_item_cliente_comprobante_venta NUMERIC
);
