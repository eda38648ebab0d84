-- Area A of shared/jobs.md: the tables its classes insert into, and those only they read.

CREATE TABLE productos_marcas (
    id_producto_marca BIGSERIAL PRIMARY KEY,
    des_producto_marca TEXT,
    porc_precio_producto_marca NUMERIC DEFAULT 0
);

-- added by area G for joins
-- clsUtilidades.EnviarMail reads its SMTP settings from this single-row table.
CREATE TABLE configuracion_sistema (
    id_configuracion_sistema BIGSERIAL PRIMARY KEY,
    servidor_smtp TEXT,
    puerto_smtp INTEGER,
    autentificacion_requerida_smtp BOOLEAN,
    nombre_cuenta_smtp TEXT,
    contrasena_smtp TEXT,
    ssl_habilitado BOOLEAN,
    tiempo_espera INTEGER,
    cuenta_correo TEXT,
    razon_social TEXT,
    nombre_fantasia_empresa TEXT,
    titulo_al_enviar_correos_electronicos_raz_soc BOOLEAN
);
