-- Area E of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area F for joins
CREATE TABLE cheques_en_recibos (
    fk_id_caja BIGINT,
    fk_id_cheque BIGINT,
    fk_id_recibo BIGINT
);

CREATE TABLE efectivo_medio_de_pago_en_recibos (
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_efectivo_medio_de_pago BIGINT
);

CREATE TABLE movimientos_cuenta_bancaria_en_recibos (
    fk_id_movimiento_cuenta_bancaria BIGINT,
    fk_id_recibo BIGINT
);

CREATE TABLE movimientos_tarjeta_credito_en_recibos (
    fk_id_movimiento_tarjeta_credito BIGINT,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT
);

CREATE TABLE otro_medio_de_pago_en_recibos (
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_otro_medio_de_pago BIGINT
);

CREATE TABLE recibos (
    id_recibo BIGSERIAL PRIMARY KEY,
    fec_recibo TIMESTAMP,
    fk_id_cliente BIGINT,
    fk_id_tipo_recibo BIGINT,
    nro_suc_recibo TEXT,
    nro_recibo BIGINT
);

CREATE TABLE tipos_recibos (
    id_tipo_recibo BIGSERIAL PRIMARY KEY,
    des_tipo_recibo TEXT,
    es_ctacte BOOLEAN
);
