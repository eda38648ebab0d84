-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area G for joins
CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    raz_soc_cliente TEXT,
    tel_cliente TEXT,
    cel_cliente TEXT,
    mail1_cliente TEXT,
    fk_id_operario BIGINT
);

CREATE TABLE presupuestos (
    id_presupuesto BIGSERIAL PRIMARY KEY,
    fk_id_operario BIGINT
);
