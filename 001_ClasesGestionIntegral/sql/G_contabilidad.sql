-- Area G of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area D for joins
CREATE TABLE operarios (
    id_operario BIGSERIAL PRIMARY KEY,
    des_operario TEXT
);

CREATE TABLE planes_de_cuentas (
    id_plan_de_cuenta BIGSERIAL PRIMARY KEY,
    cod_plan_de_cuenta TEXT,
    des_plan_de_cuenta TEXT
);

-- Area G of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area C for joins

-- Area G of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins

-- Area G of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area A for joins
