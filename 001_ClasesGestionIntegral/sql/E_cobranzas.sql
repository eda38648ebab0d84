-- Area E of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area D for joins
CREATE TABLE cheques_en_recibos (
    fk_id_cheque BIGINT,
    fk_id_recibo BIGINT
);

CREATE TABLE recibos (
    id_recibo BIGSERIAL PRIMARY KEY,
    fec_recibo TIMESTAMP,
    fk_id_tipo_recibo BIGINT
);

CREATE TABLE tipos_recibos (
    id_tipo_recibo BIGSERIAL PRIMARY KEY,
    es_ctacte BOOLEAN
);

-- Area E of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area C for joins
CREATE TABLE recibos_en_comprobantes_ventas (
    fk_id_comprobante_venta BIGINT,
    imp_recibo_en_comprobante_venta NUMERIC
);
CREATE TABLE notas_creditos_ventas_en_recibos (
    fk_id_comprobante_venta BIGINT
);
