-- MISI database (provider SubSonicProviderMISI), in database dbo. T_CODIGOS_POSTAIS and D_TipoVacina
-- are shared with the recurrent-teaching database (01_recorrente.sql).

CREATE TABLE Profissao_MISI (
    PK_ProfissaoMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Classe_id VARCHAR(255) NULL,
    CodProf VARCHAR(255) NULL,
    Profissao VARCHAR(255) NULL
);

-- Read only through SQL written as text (AlunoService, CriaEE).
CREATE TABLE NivelEnsino (
    PK_NivelEnsino INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(255) NULL
);
CREATE TABLE Freguesias_MISI (
    PK_FreguesiasMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodFreg VARCHAR(255) NULL
);
CREATE TABLE Concelhos_MISI (
    PK_ConcelhosMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodConc VARCHAR(255) NULL
);
CREATE TABLE Distritos_MISI (
    PK_DistritosMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodDist VARCHAR(255) NULL
);
