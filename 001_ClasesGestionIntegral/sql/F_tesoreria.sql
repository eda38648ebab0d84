-- Area F of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area D for joins
CREATE TABLE bancos (
    id_banco BIGSERIAL PRIMARY KEY,
    des_banco TEXT
);

CREATE TABLE cajas (
    id_caja BIGSERIAL PRIMARY KEY,
    des_caja TEXT
);

CREATE TABLE cheques (
    id_cheque BIGSERIAL PRIMARY KEY,
    estado_cheque TEXT,
    imp_cheque NUMERIC
);

CREATE TABLE cheques_en_movimientos_fondos (
    fk_id_cheque BIGINT,
    fk_id_movimiento_fondo BIGINT
);

CREATE TABLE cheques_propios (
    id_cheque_propio BIGSERIAL PRIMARY KEY,
    estado_cheque_propio TEXT,
    fk_id_cheque BIGINT,
    fk_id_pago BIGINT,
    imp_cheque_propio NUMERIC
);

CREATE TABLE cuentas_bancarias (
    id_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    fk_id_banco BIGINT,
    nro_cuenta_bancaria TEXT,
    tipo_cuenta_bancaria TEXT
);

CREATE TABLE efectivo_deposito_bancario (
    id_efectivo_deposito_bancario BIGSERIAL PRIMARY KEY,
    fk_id_moneda BIGINT,
    imp_efectivo_deposito_bancario NUMERIC,
    imp_equivalente_peso NUMERIC
);

CREATE TABLE efectivo_medio_de_pago (
    id_efectivo_medio_de_pago BIGSERIAL PRIMARY KEY,
    imp_efectivo_medio_de_pago NUMERIC,
    imp_equivalente_peso NUMERIC,
    fk_id_moneda BIGINT
);

CREATE TABLE movimientos_cuentas_bancarias (
    id_movimiento_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    fec_movimiento_cuenta_bancaria TIMESTAMP,
    fk_id_cuenta_bancaria BIGINT,
    imp_movimiento_cuenta_bancaria NUMERIC,
    nro_movimiento_cuenta_bancaria TEXT
);

CREATE TABLE movimientos_fondos (
    id_movimiento_fondo BIGSERIAL PRIMARY KEY,
    es_ctacte BOOLEAN,
    fec_movimiento_fondo TIMESTAMP
);

CREATE TABLE otro_medio_de_pago (
    id_otro_medio_de_pago BIGSERIAL PRIMARY KEY,
    des_otro_medio_de_pago TEXT,
    imp_otro_medio_de_pago NUMERIC
);

CREATE TABLE tarjeta_credito_propia (
    id_tarjeta_credito_propia BIGSERIAL PRIMARY KEY
);

-- Area F of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins
CREATE TABLE tarjetas_credito (
    id_tarjeta_credito BIGSERIAL PRIMARY KEY,
    des_tarjeta_credito TEXT
);
CREATE TABLE movimientos_tarjeta_credito (
    id_movimiento_tarjeta_credito BIGSERIAL PRIMARY KEY,
    nro_movimiento_tarjeta_credito TEXT,
    estado_movimiento_tarjeta_credito TEXT,
    imp_movimiento_tarjeta_credito NUMERIC,
    fk_id_tarjeta_credito BIGINT
);
CREATE TABLE cheques_a_cuentas_bancarias (
    fk_id_cheque BIGINT
);
CREATE TABLE cheques_en_movimientos_caja (
    fk_id_cheque BIGINT
);
