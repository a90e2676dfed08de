-- The users' database (appSetting ConexaoUtilizadores), in database dbo beside the others.
-- Utilizador, UtilizadorNoPerfil and NomesUtilizadores are read and written by the code's own SQL
-- (UtilizadorService, InovarMembership, ImpProfessores); Perfil (the role names) is used only by the
-- sign-in stand-in in stubs/Membership, which keeps its users and roles in these tables.

CREATE TABLE Utilizador (
    PK_Utilizador INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Login VARCHAR(256) NOT NULL,
    Password VARCHAR(256) NULL,
    Email VARCHAR(256) NULL,
    CreatedOn DATETIME NULL,
    UNIQUE (Login)
);

CREATE TABLE Perfil (
    PK_Perfil INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(256) NOT NULL,
    UNIQUE (Nome)
);

CREATE TABLE UtilizadorNoPerfil (
    PK_UtilizadorNoPerfil INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Utilizador INT NOT NULL,
    FK_Perfil INT NOT NULL,
    UNIQUE (FK_Utilizador, FK_Perfil)
);

CREATE TABLE NomesUtilizadores (
    PK_NomeUtilizador INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Utilizador INT NOT NULL,
    Nome VARCHAR(256) NULL,
    CreatedOn DATETIME NULL
);
