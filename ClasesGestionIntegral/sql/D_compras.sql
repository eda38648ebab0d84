-- Compras, órdenes de compra y pagos. The tables its classes insert into, and those only they read.
CREATE TABLE ajustes_cuenta_corriente_proveedores (
    id_ajuste_cuenta_corriente_proveedor BIGSERIAL PRIMARY KEY,
    des_ajuste_cuenta_corriente_proveedor TEXT,
    es_ctacte BOOLEAN,
    fec_ajuste_cuenta_corriente_proveedor TIMESTAMP,
    fk_id_proveedor BIGINT,
    imp_ajuste_cuenta_corriente_proveedor NUMERIC
);

CREATE TABLE cheques_en_pagos (
    id_cheque_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_cheque BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE cheques_propios_en_pagos (
    id_cheque_propio_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_cheque_propio BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE comprobantes_compras (
    id_comprobante_compra BIGSERIAL PRIMARY KEY,
    estado_comprobante_compra TEXT,
    fec_comprobante_compra TIMESTAMP,
    fec_contab_comprobante_compra TIMESTAMP,
    fec_venc_comprobante_compra TIMESTAMP,
    fk_id_condicion_compra BIGINT,
    fk_id_moneda BIGINT,
    fk_id_operario BIGINT,
    fk_id_producto_deposito BIGINT,
    fk_id_proveedor BIGINT,
    fk_id_tipo_comprobante_compra BIGINT,
    genera_cta_cte BOOLEAN,
    imp_moneda NUMERIC,
    nro_comprobante_compra BIGINT,
    nro_remito_comprobante_compra TEXT,
    nro_suc_comprobante_compra BIGINT,
    obs_comprobante_compra TEXT,
    porc_desc_comprobante_compra NUMERIC,
    porcentaje_descuento_pago_termino NUMERIC,
    stock BOOLEAN
);

CREATE TABLE conceptos_compras (
    id_concepto_compra BIGSERIAL PRIMARY KEY,
    des_concepto_compra TEXT
);

CREATE TABLE conceptos_ordenes_de_compras_proveedores (
    id_concepto_orden_de_compra_proveedor BIGSERIAL PRIMARY KEY,
    des_concepto_orden_de_compra_proveedor TEXT
);

CREATE TABLE conceptos_x_items_comprobantes_compras (
    id_concepto_x_item_comprobante_compra BIGSERIAL PRIMARY KEY,
    fk_id_concepto_compra BIGINT,
    fk_id_item_comprobante_compra BIGINT
);

CREATE TABLE conceptos_x_items_ordenes_de_compras_proveedores (
    id_concepto_x_item_orden_de_compra_proveedor BIGSERIAL PRIMARY KEY,
    fk_id_concepto_orden_de_compra_proveedor BIGINT,
    fk_id_item_orden_de_compra_proveedor BIGINT
);

CREATE TABLE cuentas_imputacion_items_compras (
    id_cuenta_imputacion_item_compra BIGSERIAL PRIMARY KEY,
    des_cuenta_imputacion_item_compra TEXT,
    des_grupo_estado_resultado TEXT,
    orden_grupo_estado_resultado NUMERIC
);

CREATE TABLE cuentas_imputacion_pagos_x_pagos (
    id_cuenta_imputacion_pago_x_pago BIGSERIAL PRIMARY KEY,
    fk_id_cuenta_imputacion_item_compra BIGINT,
    fk_id_pago BIGINT,
    imp_cuenta_imputacion_pago_x_pago NUMERIC
);

CREATE TABLE efectivo_deposito_bancario_en_pagos (
    id_efectivo_deposito_bancario_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_efectivo_deposito_bancario BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE efectivo_medio_de_pago_en_pagos (
    id_efectivo_medio_de_pago_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_efectivo_medio_de_pago BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE impuestos_compras (
    id_impuesto_compra BIGSERIAL PRIMARY KEY,
    des_impuesto_compra TEXT,
    es_iva BOOLEAN
);

CREATE TABLE items_comprobantes_compras (
    id_item_comprobante_compra BIGSERIAL PRIMARY KEY,
    can_item_comprobante_compra NUMERIC,
    fk_id_comprobante_compra BIGINT,
    fk_id_cuenta_imputacion_item_compra BIGINT,
    fk_id_plan_de_cuenta BIGINT,
    fk_id_tipo_no_gravado_compra BIGINT,
    imp_int_item_comprobante_compra NUMERIC,
    imp_neto_item_comprobante_compra NUMERIC,
    porc_desc_item_comprobante_compra NUMERIC,
    porc_iva_item_comprobante_compra NUMERIC
);

CREATE TABLE items_ordenes_de_compras_proveedores (
    id_item_orden_de_compra_proveedor BIGSERIAL PRIMARY KEY,
    can_item_orden_de_compra_proveedor NUMERIC,
    estado_item_orden_de_compra_proveedor TEXT,
    fk_id_orden_de_compra_proveedor BIGINT,
    imp_neto_item_orden_de_compra_proveedor NUMERIC,
    obs_item_orden_de_compra_proveedor TEXT,
    porc_desc_item_orden_de_compra_proveedor NUMERIC,
    porc_iva_item_orden_de_compra_proveedor NUMERIC
);

CREATE TABLE movimientos_cuenta_bancaria_en_pagos (
    id_movimiento_cuenta_bancaria_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_movimiento_cuenta_bancaria BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE notas_creditos_compras (
    id_nota_credito_compra BIGSERIAL PRIMARY KEY,
    en_pago BOOLEAN,
    fk_id_comprobante_compra BIGINT,
    fk_id_comprobante_nota_credito_compra BIGINT
);

CREATE TABLE notas_creditos_compras_en_pagos (
    id_nota_credito_compra_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_comprobante_compra BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE ordenes_de_compras_proveedores (
    id_orden_de_compra_proveedor BIGSERIAL PRIMARY KEY,
    destino_orden_de_compra_proveedor TEXT,
    estado_orden_de_compra_proveedor TEXT,
    fec_ent_orden_de_compra_proveedor TIMESTAMP,
    fec_orden_de_compra_proveedor TIMESTAMP,
    fk_id_condicion_compra BIGINT,
    fk_id_moneda BIGINT,
    fk_id_operario BIGINT,
    fk_id_proveedor BIGINT,
    fk_id_transporte BIGINT,
    imp_moneda NUMERIC,
    lugar_entrega_orden_de_compra_proveedor TEXT,
    nota_orden_de_compra_proveedor TEXT,
    nro_orden_de_compra_proveedor BIGINT,
    obs_orden_de_compra_proveedor TEXT,
    porc_desc_orden_de_compra_proveedor NUMERIC,
    referencia_orden_de_compra_proveedor TEXT
);

CREATE TABLE otro_medio_de_pago_en_pagos (
    id_otro_medio_de_pago_en_pago BIGSERIAL PRIMARY KEY,
    fk_id_caja BIGINT,
    fk_id_otro_medio_de_pago BIGINT,
    fk_id_pago BIGINT
);

CREATE TABLE pagos (
    id_pago BIGSERIAL PRIMARY KEY,
    fec_carga_pago TIMESTAMP,
    fec_pago TIMESTAMP,
    fk_id_cliente BIGINT,
    fk_id_operario BIGINT,
    fk_id_proveedor BIGINT,
    fk_id_tipo_pago BIGINT,
    nro_pago BIGINT,
    nro_suc_pago BIGINT,
    obs_pago TEXT
);

CREATE TABLE pagos_en_ajustes_cuenta_corriente_proveedores (
    id_pago_en_ajuste_cuenta_corriente_proveedor BIGSERIAL PRIMARY KEY,
    es_saldo_pago_anterior BOOLEAN,
    fk_id_ajuste_cuenta_corriente_proveedor BIGINT,
    fk_id_pago BIGINT,
    imp_pago_en_ajuste_cuenta_corriente_proveedor NUMERIC
);

CREATE TABLE pagos_en_comprobantes_compras (
    id_pago_en_comprobante_compra BIGSERIAL PRIMARY KEY,
    es_saldo_pago_anterior BOOLEAN,
    fk_id_comprobante_compra BIGINT,
    fk_id_pago BIGINT,
    imp_neto_pago_en_comprobante_compra NUMERIC,
    imp_pago_en_comprobante_compra NUMERIC
);

CREATE TABLE pagos_saldos_sin_imputar_en_pago (
    id_pago_saldo_sin_imputar_en_pago BIGSERIAL PRIMARY KEY,
    des_pago_saldo_sin_imputar_en_pago TEXT,
    fk_id_pago BIGINT,
    fk_id_pago_con_saldo BIGINT,
    imp_pago_saldo_sin_imputar_en_pago NUMERIC
);

CREATE TABLE productos_x_items_comprobantes_compras (
    id_producto_x_item_comprobante_compra BIGSERIAL PRIMARY KEY,
    fk_id_item_comprobante_compra BIGINT,
    fk_id_producto BIGINT
);

CREATE TABLE productos_x_items_ordenes_de_compras_proveedores (
    id_producto_x_item_orden_de_compra_proveedor BIGSERIAL PRIMARY KEY,
    fk_id_item_orden_de_compra_proveedor BIGINT,
    fk_id_producto BIGINT
);

CREATE TABLE regimenes_especiales (
    id_regimen_especial BIGSERIAL PRIMARY KEY,
    cod_regimen_especial TEXT,
    des_regimen_especial TEXT,
    fk_id_impuesto_compra BIGINT,
    fk_id_plan_de_cuenta BIGINT,
    fk_id_tipo_regimen_compra BIGINT
);

CREATE TABLE regimenes_especiales_x_comprobantes_compras (
    id_regimen_especial_x_comprobante_compra BIGSERIAL PRIMARY KEY,
    fk_id_comprobante_compra BIGINT,
    fk_id_regimen_especial BIGINT,
    imp_regimen_especial_x_comprobante_compra NUMERIC
);

CREATE TABLE retenciones_ganancias (
    id_retencion_ganancia BIGSERIAL PRIMARY KEY,
    fec_retencion_ganancia TIMESTAMP,
    fk_id_pago BIGINT,
    fk_id_proveedor BIGINT,
    imp_a_retener NUMERIC,
    imp_base_calculo NUMERIC,
    imp_minimo_imponible NUMERIC,
    imp_neto_presente_pago NUMERIC,
    imp_pagos_anteriores NUMERIC,
    imp_presente_pago NUMERIC,
    imp_retencion NUMERIC,
    imp_retenciones_anteriores NUMERIC,
    nro_retencion_ganancia BIGINT,
    porc_retencion_ganancia NUMERIC
);

CREATE TABLE retenciones_ganancias_alicuotas (
    id_retencion_ganancia_alicuota BIGSERIAL PRIMARY KEY,
    cod_retencion_ganancia_alicuota TEXT,
    des_retencion_ganancia_alicuota TEXT,
    habilitada BOOLEAN,
    imp_minimo_retencion_ganancia_alicuota NUMERIC,
    obs_retencion_ganancia_alicuota TEXT,
    porc_insc_retencion_ganancia_alicuota NUMERIC,
    porc_no_insc_retencion_ganancia_alicuota NUMERIC
);

CREATE TABLE tarjetas_creditos_propias_en_pagos (
    id_tarjeta_credito_propia_en_pago BIGSERIAL PRIMARY KEY,
    cbte_tarjeta_credito_propia_en_pago TEXT,
    fk_id_caja BIGINT,
    fk_id_pago BIGINT,
    fk_id_tarjeta_credito_propia BIGINT,
    imp_tarjeta_credito_propia_en_pago NUMERIC,
    obs_tarjeta_credito_propia_en_pago TEXT
);

CREATE TABLE tipos_comprobantes_compras (
    id_tipo_comprobante_compra BIGSERIAL PRIMARY KEY,
    des_tipo_comprobante_compra TEXT,
    discrimina_iva BOOLEAN,
    en_cuenta_corriente_suma BOOLEAN,
    es_ctacte BOOLEAN,
    es_nc BOOLEAN,
    letra TEXT,
    nro_comprobante_citicompras BIGINT,
    se_incluye_en_libro_iva BOOLEAN,
    stock BOOLEAN
);

CREATE TABLE tipos_no_gravados_compras (
    id_tipo_no_gravado_compra BIGSERIAL PRIMARY KEY,
    des_tipo_no_gravado_compra TEXT,
    fk_id_plan_de_cuenta BIGINT
);

CREATE TABLE tipos_pagos (
    id_tipo_pago BIGSERIAL PRIMARY KEY,
    des_tipo_pago TEXT,
    es_ctacte BOOLEAN
);

CREATE TABLE tipos_regimenes_compras (
    id_tipo_regimen_compra BIGSERIAL PRIMARY KEY,
    des_tipo_regimen_compra TEXT
);

CREATE TABLE movimientos_tarjeta_credito_en_pagos (
    fk_id_movimiento_tarjeta_credito BIGINT,
    fk_id_pago BIGINT
);
