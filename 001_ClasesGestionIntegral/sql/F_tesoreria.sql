-- Area F of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins
CREATE TABLE cajas (
    id_caja BIGSERIAL PRIMARY KEY,
    des_caja TEXT
);

CREATE TABLE efectivo_medio_de_pago (
    id_efectivo_medio_de_pago BIGSERIAL PRIMARY KEY,
    imp_efectivo_medio_de_pago NUMERIC,
    imp_equivalente_peso NUMERIC,
    fk_id_moneda BIGINT
);

CREATE TABLE otro_medio_de_pago (
    id_otro_medio_de_pago BIGSERIAL PRIMARY KEY,
    des_otro_medio_de_pago TEXT,
    imp_otro_medio_de_pago NUMERIC
);

CREATE TABLE bancos (
    id_banco BIGSERIAL PRIMARY KEY,
    des_banco TEXT
);

CREATE TABLE cuentas_bancarias (
    id_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    tipo_cuenta_bancaria TEXT,
    nro_cuenta_bancaria TEXT,
    fk_id_banco BIGINT
);

CREATE TABLE movimientos_cuentas_bancarias (
    id_movimiento_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    nro_movimiento_cuenta_bancaria TEXT,
    imp_movimiento_cuenta_bancaria NUMERIC,
    fk_id_cuenta_bancaria BIGINT
);

CREATE TABLE cheques (
    id_cheque BIGSERIAL PRIMARY KEY,
    estado_cheque TEXT,
    imp_cheque NUMERIC
);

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

CREATE TABLE cheques_en_movimientos_fondos (
    fk_id_cheque BIGINT
);

CREATE TABLE cheques_en_movimientos_caja (
    fk_id_cheque BIGINT
);

CREATE TABLE cuentas_imputacion_items_ventas (
    id_cuenta_imputacion_item_venta BIGSERIAL PRIMARY KEY,
    des_cuenta_imputacion_item_venta TEXT
);
