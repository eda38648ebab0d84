-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins
CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    raz_soc_cliente TEXT,
    nom_fan_cliente TEXT,
    doc_cliente TEXT,
    ib_cliente TEXT,
    mail1_cliente TEXT,
    porcentaje_comision_ventas NUMERIC,
    fk_id_operario BIGINT,
    fk_id_provincia BIGINT,
    fk_id_cliente_zona BIGINT,
    fk_id_cliente_tipo BIGINT
);

CREATE TABLE clientes_zonas (
    id_cliente_zona BIGSERIAL PRIMARY KEY,
    des_cliente_zona TEXT
);

CREATE TABLE provincias (
    id_provincia BIGSERIAL PRIMARY KEY,
    des_provincia TEXT
);

CREATE TABLE condiciones_venta (
    id_condicion_venta BIGSERIAL PRIMARY KEY
);
