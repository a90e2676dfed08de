-- The basic-school database (provider SubSonicProviderBasico), a database of its own named basico because
-- its M_Turma, M_Matricula and M_LinhaMatricula differ from the recurrent-teaching ones. Only read by
-- AlunoService (school history of a student), with the columns that SQL uses.
USE basico;

CREATE FUNCTION getdate() RETURNS DATETIME RETURN NOW();

CREATE TABLE M_Turma (
    PK_Turma INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AnoLectivo INT NULL,
    FK_Escola INT NULL
);
CREATE TABLE M_Matricula (
    PK_Matricula INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT NULL,
    FK_Aluno INT NULL,
    FK_Nivel INT NULL,
    FK_AnoNaTurma INT NULL
);
CREATE TABLE M_LinhaMatricula (
    PK_LinhaMatricula INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Matricula INT NULL,
    TransitaAno TINYINT(1) NULL DEFAULT 0
);
