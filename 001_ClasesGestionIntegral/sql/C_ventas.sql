-- Area C of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area F for joins
CREATE TABLE items_comprobantes_ventas (
    fk_id_cuenta_imputacion_item_venta BIGINT
);
