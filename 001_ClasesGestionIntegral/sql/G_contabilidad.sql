-- Area G of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area B for joins
CREATE TABLE operarios (
    id_operario BIGSERIAL PRIMARY KEY,
    des_operario TEXT
);
CREATE TABLE planes_de_cuentas (
    id_plan_de_cuenta BIGSERIAL PRIMARY KEY,
    des_plan_de_cuenta TEXT
);
