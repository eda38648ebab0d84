-- Area A of shared/jobs.md: the tables its classes insert into, and those only they read.

CREATE TABLE productos_marcas (
    id_producto_marca BIGSERIAL PRIMARY KEY,
    des_producto_marca TEXT,
    porc_precio_producto_marca NUMERIC DEFAULT 0
);

-- added by area F for joins
CREATE TABLE monedas (
    id_moneda BIGSERIAL PRIMARY KEY,
    des_moneda TEXT
);
