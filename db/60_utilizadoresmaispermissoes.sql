-- The basic-education product's users' database, UtilizadoresMaisPermissoes, on the same server: a database of
-- its own, with the columns of its Utilizador table that ImpProfessores's SQL reads.
USE UtilizadoresMaisPermissoes;

CREATE TABLE Utilizador (
    PK_Utilizador INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Login VARCHAR(256) NULL,
    Password VARCHAR(256) NULL,
    Email VARCHAR(256) NULL
);
