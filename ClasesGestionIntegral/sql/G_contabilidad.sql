-- Contabilidad, operarios y permisos, garantías, utilidades. The tables its classes insert into, and those only they read.

-- Plan de cuentas (clsPlan_de_Cuenta, clsPlanes_de_Cuentas)
CREATE TABLE planes_de_cuentas (
    id_plan_de_cuenta BIGSERIAL PRIMARY KEY,
    imputable BOOLEAN,
    es_resultado BOOLEAN,
    es_patrimonial BOOLEAN,
    es_activo BOOLEAN,
    des_plan_de_cuenta TEXT,
    cod_plan_de_cuenta BIGINT,
    des_planilla_gasto TEXT,
    des_planilla_gasto_grupo TEXT
);
-- Cuentas por defecto (clsPlan_de_Cuenta_Config): the code reads and updates row 1 only and
-- never inserts it.
CREATE TABLE planes_de_cuentas_config (
    id_plan_de_cuenta_config BIGSERIAL PRIMARY KEY,
    fk_id_plan_de_cuenta_cliente BIGINT,
    fk_id_plan_de_cuenta_debitofiscal BIGINT,
    fk_id_plan_de_cuenta_efectivo BIGINT,
    fk_id_plan_de_cuenta_cheques_terceros BIGINT,
    fk_id_plan_de_cuenta_nota_credito BIGINT,
    fk_id_plan_de_cuenta_otro BIGINT,
    fk_id_plan_de_cuenta_proveedor BIGINT,
    fk_id_plan_de_cuenta_creditofiscal BIGINT,
    fk_id_plan_de_cuenta_ret_ganancias BIGINT,
    fk_id_plan_de_cuenta_sicore_ganancias BIGINT,
    fk_id_plan_de_cuenta_ajustesctacte_proveedor BIGINT,
    fk_id_plan_de_cuenta_ajustesctacte_cliente BIGINT,
    fk_id_plan_de_cuenta_tarjeta_credito BIGINT,
    fk_id_plan_de_cuenta_ajustes_caja BIGINT,
    fk_id_plan_de_cuenta_resultado BIGINT,
    fk_id_plan_de_cuenta_facturacion_lotes BIGINT,
    fk_id_plan_de_cuenta_intereses_ganados BIGINT
);
INSERT INTO planes_de_cuentas_config (id_plan_de_cuenta_config) VALUES (1);
-- Asientos contables y sus movimientos (clsAsiento_Contable*, clsAsientos_Contables_Movimientos)
CREATE TABLE asientos_contables (
    id_asiento_contable BIGSERIAL PRIMARY KEY,
    fec_asiento_contable TIMESTAMP,
    des_asiento_contable TEXT,
    nro_grupo_asiento_contable BIGINT,
    nro_orden_manual_asiento_contable BIGINT,
    es_cierre_patrimonial BOOLEAN,
    es_cierre_resultado BOOLEAN,
    es_ctacte BOOLEAN,
    manual BOOLEAN,
    visado BOOLEAN,
    modulo TEXT,
    fk_id_operario BIGINT,
    fk_id_comprobante_venta BIGINT,
    fk_id_comprobante_compra BIGINT,
    fk_id_cheque_propio BIGINT,
    fk_id_cheque BIGINT,
    fk_id_asiento_contable BIGINT,
    fk_id_recibo BIGINT,
    fk_id_pago BIGINT,
    fk_id_ajuste_cuenta_corriente_cliente BIGINT,
    fk_id_ajuste_cuenta_corriente_proveedor BIGINT,
    fk_id_movimiento_fondo BIGINT,
    fk_id_movimiento_cuenta_bancaria BIGINT,
    fk_id_deposito_efectivo_a_cuenta_bancaria BIGINT,
    fk_id_extraccion_efectivo_de_cuenta_bancaria BIGINT,
    fk_id_plazo_fijo BIGINT,
    fk_id_movimiento_caja BIGINT,
    fk_id_transferencia_entre_cuenta_bancaria BIGINT
);
CREATE TABLE asientos_contables_movimientos (
    id_asiento_contable_movimiento BIGSERIAL PRIMARY KEY,
    imp_asiento_contable_movimiento NUMERIC,
    obs_asiento_contable_movimiento TEXT,
    es_debe BOOLEAN,
    es_haber BOOLEAN,
    fk_id_asiento_contable BIGINT,
    fk_id_plan_de_cuenta BIGINT
);
-- Cierres mensuales (clsCierreMensualContable, clsCierresMensualesContables)
CREATE TABLE cierres_mensuales_contables (
    id_cierre_mensual_contable BIGSERIAL PRIMARY KEY,
    fk_id_operario BIGINT,
    mes_cierre_mensual_contable INTEGER,
    ano_cierre_mensual_contable INTEGER,
    fec_cierre_mensual_contable TIMESTAMP
);
-- Operarios (clsOperario, clsOperarios)
CREATE TABLE operarios (
    id_operario BIGSERIAL PRIMARY KEY,
    des_operario TEXT,
    nombre_usuario TEXT,
    contrasena_usuario TEXT,
    contacto_usuario TEXT,
    habilitado BOOLEAN,
    permitir_modificar_precios BOOLEAN,
    permitir_editar_costos_productos_abm BOOLEAN,
    permitir_ver_costos_stock BOOLEAN,
    permitir_eliminar_costos_productos BOOLEAN,
    permitir_realizar_transferencias_entre_cajas BOOLEAN,
    permitir_adm_cv_cta_cte BOOLEAN,
    permitir_adm_cv_stock BOOLEAN,
    permitir_eliminar_factura_electronica BOOLEAN,
    permitir_cambiar_lista_precios_en_facturador BOOLEAN,
    mostrar_imagenes_productos_predeterminado BOOLEAN,
    mostrar_total_facturacion BOOLEAN,
    mostrar_disponibilidad_total BOOLEAN,
    agregar_lista_usuarios_en_facturador BOOLEAN,
    limitar_caja_desposito_punto_venta_local BOOLEAN,
    utilizar_mail_usuario_para_envio BOOLEAN,
    fk_id_caja BIGINT,
    fk_id_deposito BIGINT,
    nro_sucursal INTEGER,
    mail_usuario TEXT,
    contrasena_mail_usuario TEXT
);
-- The operator config.ini names (IDOperario=1) for the program's orders.
INSERT INTO operarios (des_operario) VALUES ('Pedidos remotos');
-- Areas, acciones y permisos por operario (clsArea*, clsAreas*)
CREATE TABLE areas (
    id_area BIGSERIAL PRIMARY KEY,
    des_area TEXT
);
CREATE TABLE areas_acciones (
    id_area_accion BIGSERIAL PRIMARY KEY,
    des_area_accion TEXT
);
CREATE TABLE areas_acciones_x_areas (
    fk_id_area_accion BIGINT,
    fk_id_area BIGINT
);
CREATE TABLE areas_x_operarios (
    id_area_x_operario BIGSERIAL PRIMARY KEY,
    fk_id_area BIGINT,
    fk_id_operario BIGINT
);
CREATE TABLE areas_acciones_x_operarios (
    id_area_accion_x_operario BIGSERIAL PRIMARY KEY,
    fk_id_area BIGINT,
    fk_id_area_accion BIGINT,
    fk_id_operario BIGINT
);
-- Log del sistema (clsLog_Sistema)
CREATE TABLE logs_sistema (
    id_log_sistema BIGSERIAL PRIMARY KEY,
    fec_log_sistema TIMESTAMP,
    tipo_log_sistema TEXT,
    tipo_cbte_log_sistema TEXT,
    equipo_log_sistema TEXT,
    detalle_log_sistema TEXT,
    origen_log_sistema TEXT,
    fk_id_operario BIGINT,
    fk_id_tipo BIGINT
);
-- Garantias y su seguimiento (clsGarantia*, clsGarantias*)
CREATE TABLE garantias (
    id_garantia BIGSERIAL PRIMARY KEY,
    fec_vta_garantia TIMESTAMP,
    fec_vto_garantia TIMESTAMP,
    nro_comprobante BIGINT,
    nro_suc_comprobante BIGINT,
    marca TEXT,
    vehiculo TEXT,
    patente TEXT,
    obs_garantia TEXT,
    fk_id_operario BIGINT,
    fk_id_cliente BIGINT
);
CREATE TABLE garantias_items (
    id_garantia_item BIGSERIAL PRIMARY KEY,
    fec_garantia_item TIMESTAMP,
    generador_garantia TEXT,
    obs_garantia TEXT,
    fk_id_operario BIGINT,
    fk_id_garantia BIGINT
);
