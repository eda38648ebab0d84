-- Tesorería: bancos, cheques, tarjetas, cajas, fondos y gastos. The tables its classes insert into, and those only they read.

CREATE TABLE bancos (
    id_banco BIGSERIAL PRIMARY KEY,
    des_banco TEXT
);

CREATE TABLE otro_medio_de_pago (
    id_otro_medio_de_pago BIGSERIAL PRIMARY KEY,
    des_otro_medio_de_pago TEXT,
    imp_otro_medio_de_pago NUMERIC
);

CREATE TABLE tarjetas_credito (
    id_tarjeta_credito BIGSERIAL PRIMARY KEY,
    des_tarjeta_credito TEXT
);

CREATE TABLE cajas (
    id_caja BIGSERIAL PRIMARY KEY,
    des_caja TEXT,
    es_publica BOOLEAN,
    habilitada BOOLEAN
);
CREATE TABLE cajas_transferencias_cheques (
    id_caja_transferencia_cheque BIGSERIAL PRIMARY KEY,
    fec_caja_transferencia_cheque TIMESTAMP,
    obs_caja_transferencia_cheque TEXT,
    fk_id_operario BIGINT,
    fk_id_caja_destino BIGINT,
    fk_id_caja_origen BIGINT,
    fk_id_cheque BIGINT
);
CREATE TABLE cajas_transferencias_efectivo (
    id_caja_transferencia_efectivo BIGSERIAL PRIMARY KEY,
    fec_caja_transferencia_efectivo TIMESTAMP,
    imp_caja_transferencia_efectivo NUMERIC,
    obs_caja_transferencia_efectivo TEXT,
    es_ctacte BOOLEAN,
    fk_id_operario BIGINT,
    fk_id_caja_destino BIGINT,
    fk_id_caja_origen BIGINT,
    imp_equivalente_peso NUMERIC,
    fk_id_moneda BIGINT
);
CREATE TABLE cheques (
    id_cheque BIGSERIAL PRIMARY KEY,
    nro_cheque TEXT,
    fec_ven_cheque TIMESTAMP,
    fk_id_banco BIGINT,
    tipo_cheque TEXT,
    loc_cheque TEXT,
    estado_cheque TEXT,
    imp_cheque NUMERIC,
    fec_visado_cheque TIMESTAMP,
    fec_dep_cheque TIMESTAMP,
    fec_ent_cheque TIMESTAMP,
    nro_operacion_deposito_cheque TEXT,
    fec_rech_cheque TIMESTAMP
);
CREATE TABLE cheques_de_terceros (
    id_cheque_de_tercero BIGSERIAL PRIMARY KEY,
    des_cheque_de_tercero TEXT,
    dir_cheque_de_tercero TEXT,
    loc_cheque_de_tercero TEXT,
    cp_cheque_de_tercero TEXT,
    cuit_cheque_de_tercero TEXT,
    fk_id_cheque BIGINT
);
CREATE TABLE cheques_propios (
    id_cheque_propio BIGSERIAL PRIMARY KEY,
    nro_cheque_propio TEXT,
    fec_ven_cheque_propio TIMESTAMP,
    fk_id_cuenta_bancaria BIGINT,
    fec_ent_cheque_propio TIMESTAMP,
    estado_cheque_propio TEXT,
    tipo_cheque_propio TEXT,
    imp_cheque_propio NUMERIC,
    fec_visado_cheque_propio TIMESTAMP,
    fk_id_cheque BIGINT,
    fk_id_pago BIGINT
);
CREATE TABLE cheques_propios_en_movimientos_fondos (
    id_cheque_propio_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    fk_id_cheque_propio BIGINT
);
CREATE TABLE cheques_a_cuentas_bancarias (
    id_cheque_a_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    fk_id_cuenta_bancaria BIGINT,
    fk_id_cheque BIGINT
);
CREATE TABLE cheques_en_movimientos_fondos (
    id_cheque_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    fk_id_cheque BIGINT
);
CREATE TABLE cheques_en_movimientos_caja (
    id_cheque_en_movimiento_caja BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_caja BIGINT,
    fk_id_cheque BIGINT
);
CREATE TABLE cheques_x_clientes (
    id_cheque_x_cliente BIGSERIAL PRIMARY KEY,
    fk_id_cheque BIGINT,
    fk_id_cliente BIGINT
);
CREATE TABLE cuentas_bancarias (
    id_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    nro_cuenta_bancaria TEXT,
    fk_id_banco BIGINT,
    es_activa BOOLEAN,
    fk_id_plan_de_cuenta BIGINT,
    fk_id_plan_de_cuenta_plazo_fijo BIGINT,
    tipo_cuenta_bancaria TEXT,
    fec_cuenta_bancaria TIMESTAMP
);
CREATE TABLE depositos_efectivo_a_cuentas_bancarias (
    id_deposito_efectivo_a_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    nro_deposito_efectivo_a_cuenta_bancaria TEXT,
    obs_deposito_efectivo_a_cuenta_bancaria TEXT,
    fec_deposito_efectivo_a_cuenta_bancaria TIMESTAMP,
    fk_id_cuenta_bancaria BIGINT,
    fk_id_caja BIGINT,
    fk_id_operario BIGINT,
    imp_deposito_efectivo_a_cuenta_bancaria NUMERIC,
    fec_visado_deposito_efectivo_a_cuenta_bancaria TIMESTAMP
);
CREATE TABLE efectivo_deposito_bancario (
    id_efectivo_deposito_bancario BIGSERIAL PRIMARY KEY,
    imp_efectivo_deposito_bancario NUMERIC,
    fec_efectivo_deposito_bancario TIMESTAMP,
    nro_efectivo_deposito_bancario TEXT,
    obs_efectivo_deposito_bancario TEXT,
    imp_equivalente_peso NUMERIC,
    fk_id_moneda BIGINT
);
CREATE TABLE efectivo_medio_de_pago (
    id_efectivo_medio_de_pago BIGSERIAL PRIMARY KEY,
    imp_efectivo_medio_de_pago NUMERIC,
    imp_equivalente_peso NUMERIC,
    fecha TIMESTAMP,
    es_ctacte BOOLEAN,
    fk_id_caja BIGINT,
    fk_id_moneda BIGINT
);
CREATE TABLE efectivo_medio_de_pago_en_movimientos_fondos (
    id_efectivo_medio_de_pago_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    fk_id_efectivo_medio_de_pago BIGINT
);
CREATE TABLE cuentas_imputacion_items_ventas (
    id_cuenta_imputacion_item_venta BIGSERIAL PRIMARY KEY,
    des_cuenta_imputacion_item_venta TEXT,
    es_predeterminada BOOLEAN
);
CREATE TABLE extracciones_efectivo_de_cuentas_bancarias (
    id_extraccion_efectivo_de_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    nro_extraccion_efectivo_de_cuenta_bancaria TEXT,
    obs_extraccion_efectivo_de_cuenta_bancaria TEXT,
    fec_extraccion_efectivo_de_cuenta_bancaria TIMESTAMP,
    fk_id_cuenta_bancaria BIGINT,
    fk_id_caja BIGINT,
    fk_id_operario BIGINT,
    imp_extraccion_efectivo_de_cuenta_bancaria NUMERIC,
    fec_visado_extraccion_efectivo_de_cuenta_bancaria TIMESTAMP
);
CREATE TABLE gastos (
    id_gasto BIGSERIAL PRIMARY KEY,
    fec_gasto TIMESTAMP,
    des_gasto TEXT,
    imp_gasto NUMERIC,
    obs_gasto TEXT,
    fk_id_caja BIGINT,
    fk_id_operario BIGINT,
    fk_id_gasto_rubro BIGINT,
    imp_equivalente_peso NUMERIC,
    fk_id_moneda BIGINT
);
CREATE TABLE gastos_rubros (
    id_gasto_rubro BIGSERIAL PRIMARY KEY,
    des_gasto_rubro TEXT
);
CREATE TABLE movimientos_caja (
    id_movimiento_caja BIGSERIAL PRIMARY KEY,
    fec_movimiento_caja TIMESTAMP,
    des_movimiento_caja TEXT,
    imp_movimiento_caja NUMERIC,
    obs_movimiento_caja TEXT,
    es_ctacte BOOLEAN,
    fk_id_operario BIGINT,
    fk_id_caja BIGINT,
    imp_equivalente_peso NUMERIC,
    fk_id_moneda BIGINT
);
CREATE TABLE movimientos_cuentas_bancarias (
    id_movimiento_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    nro_movimiento_cuenta_bancaria TEXT,
    fk_id_cuenta_bancaria BIGINT,
    fk_id_plan_de_cuenta BIGINT,
    tipo_movimiento_cuenta_bancaria TEXT,
    obs_movimiento_cuenta_bancaria TEXT,
    fec_movimiento_cuenta_bancaria TIMESTAMP,
    imp_movimiento_cuenta_bancaria NUMERIC,
    fec_visado_movimiento_cuenta_bancaria TIMESTAMP
);
CREATE TABLE movimientos_cuenta_bancaria_en_movimientos_fondos (
    id_movimiento_cuenta_bancaria_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    fk_id_movimiento_cuenta_bancaria BIGINT
);
CREATE TABLE movimientos_fondos (
    id_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fec_movimiento_fondo TIMESTAMP,
    fec_carga_movimiento_fondo TIMESTAMP,
    des_movimiento_fondo TEXT,
    es_ingreso BOOLEAN,
    es_egreso BOOLEAN,
    obs_movimiento_fondo TEXT,
    es_ctacte BOOLEAN,
    fk_id_caja BIGINT,
    fk_id_operario BIGINT,
    fk_id_movimiento_fondo_tipo BIGINT
);
CREATE TABLE movimientos_fondos_categorias (
    id_movimiento_fondo_categoria BIGSERIAL PRIMARY KEY,
    des_movimiento_fondo_categoria TEXT,
    des_grupo_estado_resultado TEXT,
    orden_grupo_estado_resultado BIGINT
);
CREATE TABLE movimientos_fondos_tipos (
    id_movimiento_fondo_tipo BIGSERIAL PRIMARY KEY,
    des_movimiento_fondo_tipo TEXT,
    obs_movimiento_fondo_tipo TEXT,
    fk_id_movimiento_fondo_categoria BIGINT,
    fk_id_plan_de_cuenta BIGINT,
    genera_asiento BOOLEAN,
    es_ingreso BOOLEAN,
    es_egreso BOOLEAN
);
CREATE TABLE movimientos_tarjeta_credito (
    id_movimiento_tarjeta_credito BIGSERIAL PRIMARY KEY,
    nro_movimiento_tarjeta_credito TEXT,
    fk_id_tarjeta_credito BIGINT,
    obs_movimiento_tarjeta_credito TEXT,
    fec_movimiento_tarjeta_credito TIMESTAMP,
    estado_movimiento_tarjeta_credito TEXT,
    imp_movimiento_tarjeta_credito NUMERIC,
    fec_dep_movimiento_tarjeta_credito TIMESTAMP
);
CREATE TABLE movimientos_tarjeta_credito_a_cuentas_bancarias (
    id_movimiento_tarjeta_credito_a_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    fk_id_cuenta_bancaria BIGINT,
    fk_id_movimiento_tarjeta_credito BIGINT
);
CREATE TABLE movimientos_tarjeta_credito_en_movimientos_fondos (
    id_movimiento_tarjeta_credito_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    fk_id_movimiento_tarjeta_credito BIGINT
);
CREATE TABLE otro_medio_de_pago_en_movimientos_fondos (
    id_otro_medio_de_pago_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    fk_id_otro_medio_de_pago BIGINT
);
CREATE TABLE plazos_fijos (
    id_plazo_fijo BIGSERIAL PRIMARY KEY,
    fec_venc_plazo_fijo TIMESTAMP,
    obs_plazo_fijo TEXT,
    fec_plazo_fijo TIMESTAMP,
    fk_id_cuenta_bancaria BIGINT,
    fk_id_operario BIGINT,
    imp_plazo_fijo NUMERIC,
    fec_visado_plazo_fijo TIMESTAMP,
    imp_intereses NUMERIC,
    fk_id_caja BIGINT,
    fec_visado_acreditado_plazo_fijo TIMESTAMP,
    imp_ret_ganancias NUMERIC
);
CREATE TABLE tarjetas_creditos_propias (
    id_tarjeta_credito_propia BIGSERIAL PRIMARY KEY,
    des_tarjeta_credito_propia TEXT,
    fk_id_plan_de_cuenta BIGINT,
    es_activa BOOLEAN,
    obs_tarjeta_credito_propia TEXT,
    fec_venc_tarjeta_credito_propia TIMESTAMP
);
CREATE TABLE tarjetas_creditos_propias_en_movimientos_fondos (
    id_tarjeta_credito_propia_en_movimiento_fondo BIGSERIAL PRIMARY KEY,
    fk_id_movimiento_fondo BIGINT,
    fk_id_caja BIGINT,
    cbte_tarjeta_credito_propia_en_movimiento_fondo TEXT,
    obs_tarjeta_credito_propia_en_movimiento_fondo TEXT,
    imp_tarjeta_credito_propia_en_movimiento_fondo NUMERIC,
    fk_id_tarjeta_credito_propia BIGINT
);
CREATE TABLE transferencias_entre_cuentas_bancarias (
    id_transferencia_entre_cuenta_bancaria BIGSERIAL PRIMARY KEY,
    nro_transferencia_entre_cuenta_bancaria TEXT,
    obs_transferencia_entre_cuenta_bancaria TEXT,
    fec_transferencia_entre_cuenta_bancaria TIMESTAMP,
    fk_id_cuenta_bancaria_origen BIGINT,
    fk_id_cuenta_bancaria_destino BIGINT,
    fk_id_operario BIGINT,
    imp_transferencia_entre_cuenta_bancaria NUMERIC,
    fec_visado_transferencia_entre_cuenta_bancaria TIMESTAMP
);
CREATE TABLE valores_situacion_diaria (
    id_valor_situacion_diaria BIGSERIAL PRIMARY KEY,
    fec_valor_situacion_diaria TIMESTAMP,
    dolar NUMERIC,
    disponibilidad_pesos NUMERIC,
    disponibilidad_cheques NUMERIC,
    disponibilidad_banco NUMERIC,
    disponibilidad_dolares NUMERIC,
    disponibilidad NUMERIC,
    creditos NUMERIC,
    creditos_clientes NUMERIC,
    stock NUMERIC,
    cheques_emitidos NUMERIC,
    deudas_proveedores NUMERIC,
    situacion NUMERIC
);
