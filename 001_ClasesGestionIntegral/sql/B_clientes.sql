-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area A for joins
CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    raz_soc_cliente TEXT
);
CREATE TABLE proveedores (
    id_proveedor BIGSERIAL PRIMARY KEY,
    raz_soc_proveedor TEXT,
    nom_fan_proveedor TEXT,
    porc_bon_total_escalonado_proveedor NUMERIC DEFAULT 0
);
CREATE TABLE remitos_ventas (
    id_remito_venta BIGSERIAL PRIMARY KEY,
    fec_remito_venta TIMESTAMP,
    estado_remito_venta TEXT,
    descuenta_stock BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_remitos_ventas (
    id_item_remito_venta BIGSERIAL PRIMARY KEY,
    can_item_remito_venta NUMERIC DEFAULT 0,
    fk_id_remito_venta BIGINT
);
CREATE TABLE productos_x_items_remitos_ventas (
    fk_id_item_remito_venta BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE remitos_compras (
    id_remito_compra BIGSERIAL PRIMARY KEY,
    fec_remito_compra TIMESTAMP,
    estado_remito_compra TEXT,
    suma_stock BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_remitos_compras (
    id_item_remito_compra BIGSERIAL PRIMARY KEY,
    can_item_remito_compra NUMERIC DEFAULT 0,
    fk_id_remito_compra BIGINT
);
CREATE TABLE productos_x_items_remitos_compras (
    fk_id_item_remito_compra BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE remitos_transito (
    id_remito_transito BIGSERIAL PRIMARY KEY,
    fec_remito_transito TIMESTAMP,
    stock BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_remitos_transito (
    id_item_remito_transito BIGSERIAL PRIMARY KEY,
    can_item_remito_transito NUMERIC DEFAULT 0,
    fk_id_remito_transito BIGINT
);
CREATE TABLE productos_x_items_remitos_transito (
    fk_id_item_remito_transito BIGINT,
    fk_id_producto BIGINT
);
