-- Area C of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area A for joins
CREATE TABLE tipos_comprobantes_ventas (
    id_tipo_comprobante_venta BIGSERIAL PRIMARY KEY,
    es_ctacte BOOLEAN DEFAULT False,
    stock BOOLEAN DEFAULT False
);
CREATE TABLE comprobantes_ventas (
    id_comprobante_venta BIGSERIAL PRIMARY KEY,
    fec_comprobante_venta TIMESTAMP,
    estado_comprobante_venta TEXT,
    stock BOOLEAN DEFAULT False,
    fk_id_tipo_comprobante_venta BIGINT,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_comprobantes_ventas (
    id_item_comprobante_venta BIGSERIAL PRIMARY KEY,
    can_item_comprobante_venta NUMERIC DEFAULT 0,
    fk_id_comprobante_venta BIGINT
);
CREATE TABLE productos_x_items_comprobantes_ventas (
    fk_id_item_comprobante_venta BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE alicuotas_iva (
    id_alicuota_iva BIGSERIAL PRIMARY KEY,
    imp_alicuota_iva NUMERIC DEFAULT 0
);
CREATE TABLE actividades_liquidacion_iva (
    id_actividad_liquidacion_iva BIGSERIAL PRIMARY KEY,
    cod_actividad_liquidacion_iva TEXT,
    des_actividad_liquidacion_iva TEXT
);
CREATE TABLE actividades_liquidacion_dgr (
    id_actividad_liquidacion_dgr BIGSERIAL PRIMARY KEY,
    cod_actividad_liquidacion_dgr TEXT,
    des_actividad_liquidacion_dgr TEXT
);
