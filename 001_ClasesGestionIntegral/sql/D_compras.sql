-- Area D of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area F for joins
CREATE TABLE cheques_en_pagos (
    fk_id_pago BIGINT,
    fk_id_caja BIGINT,
    fk_id_cheque BIGINT
);

CREATE TABLE cheques_propios_en_pagos (
    fk_id_cheque_propio BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE efectivo_deposito_bancario_en_pagos (
    fk_id_pago BIGINT,
    fk_id_caja BIGINT,
    fk_id_efectivo_deposito_bancario BIGINT
);

CREATE TABLE efectivo_medio_de_pago_en_pagos (
    id_efectivo_medio_de_pago_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_pago BIGINT,
    fk_id_efectivo_medio_de_pago BIGINT,
    fk_id_caja BIGINT
);

CREATE TABLE movimientos_cuenta_bancaria_en_pagos (
    fk_id_movimiento_cuenta_bancaria BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE movimientos_tarjeta_credito_en_pagos (
    fk_id_movimiento_tarjeta_credito BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE pagos (
    id_pago BIGSERIAL PRIMARY KEY,
    fk_id_proveedor BIGINT,
    fk_id_tipo_pago BIGINT,
    fec_pago TIMESTAMP,
    nro_suc_pago TEXT,
    nro_pago TEXT
);

CREATE TABLE tipos_pagos (
    id_tipo_pago BIGSERIAL PRIMARY KEY,
    es_ctacte BOOLEAN,
    des_tipo_pago TEXT
);

CREATE TABLE otro_medio_de_pago_en_pagos (
    fk_id_pago BIGINT,
    fk_id_caja BIGINT,
    fk_id_otro_medio_de_pago BIGINT
);
