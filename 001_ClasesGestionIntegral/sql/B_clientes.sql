-- Area B of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area F for joins
CREATE TABLE clientes (
    id_cliente BIGSERIAL PRIMARY KEY,
    raz_soc_cliente TEXT
);

CREATE TABLE proveedores (
    id_proveedor BIGSERIAL PRIMARY KEY,
    raz_soc_proveedor TEXT
);
