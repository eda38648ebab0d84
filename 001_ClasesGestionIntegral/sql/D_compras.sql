-- Area D of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area B for joins
CREATE TABLE conceptos_compras (
    id_concepto_compra BIGSERIAL PRIMARY KEY,
    des_concepto_compra TEXT
);
CREATE TABLE cuentas_imputacion_items_compras (
    id_cuenta_imputacion_item_compra BIGSERIAL PRIMARY KEY,
    des_cuenta_imputacion_item_compra TEXT
);
CREATE TABLE retenciones_ganancias_alicuotas (
    id_retencion_ganancia_alicuota BIGSERIAL PRIMARY KEY,
    porc_insc_retencion_ganancia_alicuota NUMERIC,
    porc_no_insc_retencion_ganancia_alicuota NUMERIC,
    imp_minimo_retencion_ganancia_alicuota NUMERIC
);
