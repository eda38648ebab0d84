-- Area A of shared/jobs.md: the tables its classes insert into, and those only they read.

CREATE TABLE productos_marcas (
    id_producto_marca BIGSERIAL PRIMARY KEY,
    des_producto_marca TEXT,
    porc_precio_producto_marca NUMERIC DEFAULT 0
);

-- added by area D for joins
CREATE TABLE monedas (
    id_moneda BIGSERIAL PRIMARY KEY,
    des_moneda TEXT
);

CREATE TABLE productos (
    cod_producto TEXT,
    des_producto TEXT,
    fk_id_producto_marca BIGINT,
    fk_id_producto_rubro BIGINT,
    id_producto BIGSERIAL PRIMARY KEY
);

CREATE TABLE productos_depositos (
    id_producto_deposito BIGSERIAL PRIMARY KEY,
    des_producto_deposito TEXT
);

CREATE TABLE productos_rubros (
    id_producto_rubro BIGSERIAL PRIMARY KEY,
    des_producto_rubro TEXT
);
