-- Area C of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area G for joins
CREATE TABLE comprobantes_ventas (
    id_comprobante_venta BIGSERIAL PRIMARY KEY,
    fk_id_vendedor BIGINT
);
