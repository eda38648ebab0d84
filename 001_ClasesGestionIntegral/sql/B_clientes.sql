-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area D for joins
CREATE TABLE condiciones_compra (
    id_condicion_compra BIGSERIAL PRIMARY KEY,
    des_condicion_compra TEXT
);

CREATE TABLE proveedores (
    id_proveedor BIGSERIAL PRIMARY KEY,
    barrio_proveedor TEXT,
    calle_proveedor TEXT,
    cp_proveedor TEXT,
    cuit_proveedor TEXT,
    dpto_proveedor TEXT,
    fk_id_retencion_ganancia_alicuota BIGINT,
    fk_id_tipo_documento BIGINT,
    fk_id_tipo_iva BIGINT,
    ib_proveedor TEXT,
    loc_proveedor TEXT,
    mail1_proveedor TEXT,
    mail2_proveedor TEXT,
    nom_fan_proveedor TEXT,
    nro_casa_proveedor TEXT,
    piso_proveedor TEXT,
    prov_proveedor TEXT,
    raz_soc_proveedor TEXT
);

CREATE TABLE transportes (
    id_transporte BIGSERIAL PRIMARY KEY,
    des_transporte TEXT
);

CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    des_cliente TEXT
);
