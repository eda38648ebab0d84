-- Area D of shared/jobs.md: the tables its classes insert into, and those only they read.

-- added by area E for joins
CREATE TABLE cheques_en_pagos (
    fk_id_cheque BIGINT
);
