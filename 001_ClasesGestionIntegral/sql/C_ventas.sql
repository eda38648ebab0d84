-- Area C of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area D for joins
CREATE TABLE tipos_documentos (
    id_tipo_documento BIGSERIAL PRIMARY KEY,
    cod_tipo_documento TEXT
);

CREATE TABLE tipos_iva (
    id_tipo_iva BIGSERIAL PRIMARY KEY,
    des_tipo_iva TEXT
);
