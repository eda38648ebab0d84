-- Area D of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area A for joins
CREATE TABLE tipos_comprobantes_compras (
    id_tipo_comprobante_compra BIGSERIAL PRIMARY KEY,
    es_ctacte BOOLEAN DEFAULT False,
    stock BOOLEAN DEFAULT False
);
CREATE TABLE comprobantes_compras (
    id_comprobante_compra BIGSERIAL PRIMARY KEY,
    fec_comprobante_compra TIMESTAMP,
    estado_comprobante_compra TEXT,
    stock BOOLEAN DEFAULT False,
    fk_id_tipo_comprobante_compra BIGINT,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_comprobantes_compras (
    id_item_comprobante_compra BIGSERIAL PRIMARY KEY,
    can_item_comprobante_compra NUMERIC DEFAULT 0,
    fk_id_comprobante_compra BIGINT
);
CREATE TABLE productos_x_items_comprobantes_compras (
    fk_id_item_comprobante_compra BIGINT,
    fk_id_producto BIGINT
);
