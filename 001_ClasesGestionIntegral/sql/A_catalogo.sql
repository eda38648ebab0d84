-- Area A of shared/jobs.md: the tables its classes insert into, and those only they read.

CREATE TABLE productos_marcas (
    id_producto_marca BIGSERIAL PRIMARY KEY,
    des_producto_marca TEXT,
    porc_precio_producto_marca NUMERIC DEFAULT 0
);

-- added by area B for joins
CREATE TABLE productos (
    id_producto BIGSERIAL PRIMARY KEY,
    cod_producto TEXT,
    des_producto TEXT,
    fk_id_producto_rubro BIGINT,
    costo_producto NUMERIC,
    fk_id_producto_marca BIGINT,
    pre_producto TEXT,
    fk_id_producto_tipo BIGINT,
    obs_producto TEXT,
    costo_comparativa NUMERIC
);
CREATE TABLE productos_rubros (
    id_producto_rubro BIGSERIAL PRIMARY KEY,
    des_producto_rubro TEXT
);
CREATE TABLE productos_depositos (
    id_producto_deposito BIGSERIAL PRIMARY KEY,
    des_producto_deposito TEXT
);
CREATE TABLE listas_precios (
    id_lista_precio BIGSERIAL PRIMARY KEY,
    des_lista_precio TEXT
);
CREATE TABLE monedas (
    id_moneda BIGSERIAL PRIMARY KEY,
    des_moneda TEXT,
    imp_moneda NUMERIC
);
CREATE TABLE productos_tipos (
    id_producto_tipo BIGSERIAL PRIMARY KEY,
    des_producto_tipo TEXT
);
