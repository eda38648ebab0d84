-- Area A of shared/jobs.md: the tables its classes insert into, and those only they read.

CREATE TABLE productos_marcas (
    id_producto_marca BIGSERIAL PRIMARY KEY,
    des_producto_marca TEXT,
    porc_precio_producto_marca NUMERIC DEFAULT 0
);

-- added by area D for joins
CREATE TABLE monedas (
    id_moneda BIGSERIAL PRIMARY KEY,
    des_moneda TEXT,
    cod_moneda TEXT
);

CREATE TABLE productos (
    cod_producto TEXT,
    des_producto TEXT,
    fk_id_producto_marca BIGINT,
    fk_id_producto_rubro BIGINT,
    id_producto BIGSERIAL PRIMARY KEY,
    ean_producto TEXT,
    obs_producto TEXT,
    pre_producto TEXT,
    costo_producto NUMERIC,
    costo_comparativa NUMERIC,
    porc_iva_producto NUMERIC,
    imp_tributo NUMERIC,
    peso_producto NUMERIC,
    cant_unidades_x_envase NUMERIC,
    fk_id_producto_tipo BIGINT
);

CREATE TABLE productos_depositos (
    id_producto_deposito BIGSERIAL PRIMARY KEY,
    des_producto_deposito TEXT
);

CREATE TABLE productos_rubros (
    id_producto_rubro BIGSERIAL PRIMARY KEY,
    des_producto_rubro TEXT
);

-- added by area C for joins
CREATE TABLE productos_tipos (
    id_producto_tipo BIGSERIAL PRIMARY KEY,
    des_producto_tipo TEXT
);
CREATE TABLE sucursales (
    nro_sucursal BIGINT,
    es_factura_electronica BOOLEAN,
    es_bono_fiscal BOOLEAN,
    es_fiscal BOOLEAN,
    es_cai BOOLEAN
);

-- added by area E for joins
