-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area D for joins
CREATE TABLE condiciones_compra (
    id_condicion_compra BIGSERIAL PRIMARY KEY,
    des_condicion_compra TEXT
);

CREATE TABLE proveedores (
    id_proveedor BIGSERIAL PRIMARY KEY,
    barrio_proveedor TEXT,
    calle_proveedor TEXT,
    cp_proveedor TEXT,
    cuit_proveedor TEXT,
    dpto_proveedor TEXT,
    fk_id_retencion_ganancia_alicuota BIGINT,
    fk_id_tipo_documento BIGINT,
    fk_id_tipo_iva BIGINT,
    ib_proveedor TEXT,
    loc_proveedor TEXT,
    mail1_proveedor TEXT,
    mail2_proveedor TEXT,
    nom_fan_proveedor TEXT,
    nro_casa_proveedor TEXT,
    piso_proveedor TEXT,
    prov_proveedor TEXT,
    raz_soc_proveedor TEXT,
    porc_bon_total_escalonado_proveedor NUMERIC DEFAULT 0
);

CREATE TABLE transportes (
    id_transporte BIGSERIAL PRIMARY KEY,
    des_transporte TEXT
);

CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    des_cliente TEXT,
    raz_soc_cliente TEXT,
    nom_fan_cliente TEXT,
    doc_cliente TEXT,
    calle_cliente TEXT,
    nro_casa_cliente TEXT,
    piso_cliente TEXT,
    dpto_cliente TEXT,
    barrio_cliente TEXT,
    cp_cliente TEXT,
    loc_cliente TEXT,
    tel_cliente TEXT,
    cel_cliente TEXT,
    cont_cliente TEXT,
    mail1_cliente TEXT,
    mail2_cliente TEXT,
    ib_cliente TEXT,
    orden_cliente TEXT,
    es_activo BOOLEAN,
    porcentaje_comision_ventas NUMERIC,
    porcentaje_descuento_items NUMERIC,
    fk_id_cliente_tipo BIGINT,
    fk_id_cliente_zona BIGINT,
    fk_id_lista_precio BIGINT,
    fk_id_operario BIGINT,
    fk_id_provincia BIGINT,
    fk_id_tipo_documento BIGINT,
    fk_id_tipo_iva BIGINT,
    fk_id_transporte BIGINT
);

-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area C for joins
CREATE TABLE clientes_domicilios (
    id_cliente_domicilio BIGSERIAL PRIMARY KEY,
    des_cliente_domicilio TEXT,
    calle_cliente TEXT,
    nro_casa_cliente TEXT,
    loc_cliente TEXT,
    fk_id_provincia BIGINT
);
CREATE TABLE clientes_tipos (
    id_cliente_tipo BIGSERIAL PRIMARY KEY,
    des_cliente_tipo TEXT
);
CREATE TABLE clientes_zonas (
    id_cliente_zona BIGSERIAL PRIMARY KEY,
    des_cliente_zona TEXT
);
CREATE TABLE condiciones_venta (
    id_condicion_venta BIGSERIAL PRIMARY KEY,
    des_condicion_venta TEXT,
    ctacte BOOLEAN
);
CREATE TABLE provincias (
    id_provincia BIGSERIAL PRIMARY KEY,
    des_provincia TEXT
);
CREATE TABLE pedidos (
    id_pedido BIGSERIAL PRIMARY KEY,
    fec_pedido TIMESTAMP,
    nro_pedido BIGINT,
    nro_suc_pedido BIGINT,
    porc_desc_pedido NUMERIC,
    fk_id_tipo_pedido BIGINT
);
CREATE TABLE tipos_pedidos (
    id_tipo_pedido BIGSERIAL PRIMARY KEY,
    des_tipo_pedido TEXT
);
CREATE TABLE items_pedidos (
    id_item_pedido BIGSERIAL PRIMARY KEY,
    can_item_pedido NUMERIC,
    imp_neto_item_pedido NUMERIC,
    porc_desc_item_pedido NUMERIC,
    fk_id_pedido BIGINT
);
CREATE TABLE productos_x_items_pedidos (
    fk_id_producto BIGINT,
    fk_id_item_pedido BIGINT
);
CREATE TABLE conceptos_x_items_pedidos (
    fk_id_concepto_venta BIGINT
);
CREATE TABLE conceptos_x_items_remitos_ventas (
    fk_id_concepto_venta BIGINT
);

-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins

-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area A for joins
CREATE TABLE remitos_ventas (
    id_remito_venta BIGSERIAL PRIMARY KEY,
    fec_remito_venta TIMESTAMP,
    estado_remito_venta TEXT,
    descuenta_stock BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_remitos_ventas (
    id_item_remito_venta BIGSERIAL PRIMARY KEY,
    can_item_remito_venta NUMERIC DEFAULT 0,
    fk_id_remito_venta BIGINT
);
CREATE TABLE productos_x_items_remitos_ventas (
    fk_id_item_remito_venta BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE remitos_compras (
    id_remito_compra BIGSERIAL PRIMARY KEY,
    fec_remito_compra TIMESTAMP,
    estado_remito_compra TEXT,
    suma_stock BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_remitos_compras (
    id_item_remito_compra BIGSERIAL PRIMARY KEY,
    can_item_remito_compra NUMERIC DEFAULT 0,
    fk_id_remito_compra BIGINT
);
CREATE TABLE productos_x_items_remitos_compras (
    fk_id_item_remito_compra BIGINT,
    fk_id_producto BIGINT
);
CREATE TABLE remitos_transito (
    id_remito_transito BIGSERIAL PRIMARY KEY,
    fec_remito_transito TIMESTAMP,
    stock BOOLEAN DEFAULT False,
    fk_id_producto_deposito BIGINT
);
CREATE TABLE items_remitos_transito (
    id_item_remito_transito BIGSERIAL PRIMARY KEY,
    can_item_remito_transito NUMERIC DEFAULT 0,
    fk_id_remito_transito BIGINT
);
CREATE TABLE productos_x_items_remitos_transito (
    fk_id_item_remito_transito BIGINT,
    fk_id_producto BIGINT
);

-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area G for joins
CREATE TABLE presupuestos (
    id_presupuesto BIGSERIAL PRIMARY KEY,
    fk_id_operario BIGINT
);

-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area F for joins
