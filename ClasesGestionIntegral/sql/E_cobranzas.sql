-- Cobranzas: recibos, retenciones sufridas, ajustes de clientes. The tables its classes insert into, and those only they read.

-- Receipts and their types
CREATE TABLE tipos_recibos (
    id_tipo_recibo BIGSERIAL PRIMARY KEY,
    des_tipo_recibo TEXT,
    es_ctacte BOOLEAN,
    es_fiscal BOOLEAN,
    nro_orden_tipo_recibo BIGINT
);
CREATE TABLE recibos (
    id_recibo BIGSERIAL PRIMARY KEY,
    fec_recibo TIMESTAMP,
    fec_carga_recibo TIMESTAMP,
    fec_comision_recibo DATE,
    nro_recibo BIGINT,
    nro_suc_recibo BIGINT,
    nro_recibo_pda TEXT,
    es_anulado BOOLEAN,
    obs_recibo TEXT,
    porcentaje_comision NUMERIC,
    saldo_ctacte NUMERIC,
    fk_id_cliente BIGINT,
    fk_id_operario BIGINT,
    fk_id_tipo_recibo BIGINT
);
-- Means of payment received in a receipt, each booked to a cash box
CREATE TABLE efectivo_medio_de_pago_en_recibos (
    id_efectivo_medio_de_pago_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_efectivo_medio_de_pago BIGINT
);
CREATE TABLE otro_medio_de_pago_en_recibos (
    id_otro_medio_de_pago_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_otro_medio_de_pago BIGINT
);
CREATE TABLE cheques_en_recibos (
    id_cheque_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_cheque BIGINT
);
CREATE TABLE movimientos_cuenta_bancaria_en_recibos (
    id_movimiento_cuenta_bancaria_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_movimiento_cuenta_bancaria BIGINT
);
CREATE TABLE movimientos_tarjeta_credito_en_recibos (
    id_movimiento_tarjeta_credito_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_movimiento_tarjeta_credito BIGINT
);
CREATE TABLE notas_creditos_ventas_en_recibos (
    id_nota_credito_venta_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_comprobante_venta BIGINT,
    imp_comprobante_venta NUMERIC
);
-- Withholding vouchers received and their types
CREATE TABLE tipos_comprobantes_retenciones (
    id_tipo_comprobante_retencion BIGSERIAL PRIMARY KEY,
    des_tipo_comprobante_retencion TEXT,
    abrev_tipo_comprobante_retencion TEXT,
    fk_id_plan_de_cuenta BIGINT,
    se_incluye_en_libro_iva_ventas BOOLEAN,
    es_iva BOOLEAN
);
CREATE TABLE comprobantes_retenciones (
    id_comprobante_retencion BIGSERIAL PRIMARY KEY,
    fec_comprobante_retencion TIMESTAMP,
    fec_contab_comprobante_retencion TIMESTAMP,
    nro_comprobante_retencion TEXT,
    imp_comprobante_retencion NUMERIC,
    fk_id_tipo_comprobante_retencion BIGINT,
    fk_id_cliente BIGINT
);
CREATE TABLE comprobantes_retenciones_en_recibos (
    id_comprobante_retencion_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_comprobante_retencion BIGINT
);
-- Receipt amounts imputed to sale accounts
CREATE TABLE cuentas_imputacion_recibos_x_recibos (
    id_cuenta_imputacion_recibo_x_recibo BIGSERIAL PRIMARY KEY,
    imp_cuenta_imputacion_recibo_x_recibo NUMERIC,
    fk_id_cuenta_imputacion_item_venta BIGINT,
    fk_id_recibo BIGINT
);
-- Receipts applied to sale vouchers
CREATE TABLE recibos_en_comprobantes_ventas (
    id_recibo_en_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_comprobante_venta BIGINT,
    imp_recibo_en_comprobante_venta NUMERIC
);
-- Client current-account adjustments
CREATE TABLE ajustes_cuenta_corriente_clientes (
    id_ajuste_cuenta_corriente_cliente BIGSERIAL PRIMARY KEY,
    des_ajuste_cuenta_corriente_cliente TEXT,
    fec_ajuste_cuenta_corriente_cliente TIMESTAMP,
    fk_id_cliente BIGINT,
    es_ctacte BOOLEAN,
    imp_ajuste_cuenta_corriente_cliente NUMERIC
);
CREATE TABLE recibos_en_ajustes_cuenta_corriente_clientes (
    id_recibo_en_ajuste_cuenta_corriente_cliente BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_ajuste_cuenta_corriente_cliente BIGINT,
    imp_recibo_en_ajuste_cuenta_corriente_cliente NUMERIC
);
CREATE TABLE ajustes_cuenta_corriente_clientes_en_recibos (
    id_ajuste_cuenta_corriente_cliente_en_recibo BIGSERIAL PRIMARY KEY,
    fk_id_recibo BIGINT,
    fk_id_caja BIGINT,
    fk_id_comprobante_venta BIGINT
);
