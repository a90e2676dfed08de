-- Identity database (provider SubSonicProviderIdentificacao), in database dbo beside the others:
-- the tables of DALIDENT, and those that the code reads through the Ident connection.

CREATE TABLE D_EquivEscalaoSIGE3 (
    PK_EquivEscalaoSIGE3 INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AnoLectivo INT NULL,
    EscalaoNormalSIGE3 VARCHAR(255) NULL,
    FK_Escola INT NULL,
    IDEscalaoNormalSIGE3 INT NULL
);
CREATE TABLE D_EquivEscalaoSIGE3Escaloes (
    PK_EquivEscalaoSIGE3Escaloes INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    EscalaoGalmelio VARCHAR(255) NULL,
    EscalaoSIGE3 VARCHAR(255) NULL,
    FK_EquivEscalaoSIGE3 INT NULL,
    IDEscalaoSIGE3 INT NULL
);
CREATE TABLE D_LigacaoUtilizadorProfessor (
    PK_LigacaoUtilizadorProfessor INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Professor INT NULL,
    FK_Utilizador INT NULL
);
CREATE TABLE D_Professor (
    PK_Professor INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Apagado TINYINT(1) NULL DEFAULT 0,
    Email VARCHAR(255) NULL,
    FK_Escola INT NULL,
    Nome VARCHAR(255) NULL,
    NomeReduzido VARCHAR(255) NULL,
    NumeroContribuinte VARCHAR(255) NULL,
    NumID VARCHAR(255) NULL,
    ProfessorExternoEscola TINYINT(1) NULL DEFAULT 0,
    Telefone VARCHAR(255) NULL
);
CREATE TABLE I_BoletimVacinas (
    PK_BoletimVacina INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    ID_Aluno INT NULL,
    ID_Vacina INT NULL,
    Proxima_Dose DATETIME NULL,
    Ultima_Dose DATETIME NULL
);
CREATE TABLE I_IdentAluno (
    PK_IdentAluno INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    BI INT NULL,
    Cedula VARCHAR(255) NULL,
    Codigo_Nivel_Mae INT NULL,
    Codigo_Nivel_Pai INT NULL,
    Codigo_Socio_Mae INT NULL,
    Codigo_Socio_Pai INT NULL,
    Email VARCHAR(255) NULL,
    Email_Mae VARCHAR(255) NULL,
    Email_Pai VARCHAR(255) NULL,
    Fax VARCHAR(255) NULL,
    FK_Escola INT NULL,
    ID_Codigo_Postal INT NULL,
    ID_Freguesia_Residencia INT NULL,
    ID_Nacionalidade INT NULL,
    ID_Nacionalidade_Mae INT NULL,
    ID_Nacionalidade_Pai INT NULL,
    ID_Naturalidade INT NULL,
    ID_Naturalidade_Mae INT NULL,
    ID_Naturalidade_Pai INT NULL,
    ID_NaturalidadePais INT NULL,
    ID_SituacaoEmp_Mae INT NULL,
    ID_SituacaoEmp_Pai INT NULL,
    Mae VARCHAR(255) NULL,
    N_Benef VARCHAR(255) NULL,
    NArquivoMorto VARCHAR(255) NULL,
    Nascimento DATETIME NULL,
    NFiscal INT NULL,
    NFiscalMAE INT NULL,
    NFiscalPAI INT NULL,
    NIB VARCHAR(255) NULL,
    Nome VARCHAR(255) NULL,
    NumeroProcesso INT NULL,
    Pai VARCHAR(255) NULL,
    Passaporte VARCHAR(255) NULL,
    Residencia VARCHAR(255) NULL,
    Sexo VARCHAR(255) NULL,
    TELEFONE1 VARCHAR(255) NULL,
    Telemovel VARCHAR(255) NULL,
    Telemovel_Mae VARCHAR(255) NULL,
    Telemovel_Pai VARCHAR(255) NULL,
    OutroDocIdent VARCHAR(255) NULL,
    ID_TipoDocIdent INT NULL,
    DATA_BI DATETIME NULL,
    ID_Arquivo INT NULL
);
CREATE TABLE P_EmailApagados (
    PK_EmailApagados INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Anexos TEXT NULL,
    Assunto VARCHAR(255) NULL,
    DataEnvio DATETIME NULL,
    EmailDe VARCHAR(255) NULL,
    EmailPara VARCHAR(255) NULL,
    EnderecoIP VARCHAR(255) NULL,
    EnderecoIPApagou VARCHAR(255) NULL,
    EnvioComSucesso TINYINT(1) NULL DEFAULT 0,
    FK_EmailEnviado INT NULL,
    FK_Professor INT NULL,
    FK_Turma INT NULL,
    FK_Utilizador INT NULL,
    FK_UtilizadorApagou INT NULL,
    NIFProfessor VARCHAR(255) NULL,
    NomeDestinatario VARCHAR(255) NULL,
    Programa VARCHAR(255) NULL,
    TextoEmail TEXT NULL,
    TipoUtilizador VARCHAR(255) NULL,
    TipoUtilizadorApagou VARCHAR(255) NULL
);
CREATE TABLE P_EmailEnviados (
    PK_EmailEnviado INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Assunto VARCHAR(255) NULL,
    DataEnvio DATETIME NULL,
    EmailDe VARCHAR(255) NULL,
    EmailPara VARCHAR(255) NULL,
    EnderecoIP VARCHAR(255) NULL,
    EnvioComSucesso TINYINT(1) NULL DEFAULT 0,
    FK_Professor INT NULL,
    FK_Turma INT NULL,
    FK_Utilizador INT NULL,
    NIFProfessor VARCHAR(255) NULL,
    NomeDestinatario VARCHAR(255) NULL,
    Programa VARCHAR(255) NULL,
    TextoEmail TEXT NULL,
    TipoUtilizador VARCHAR(255) NULL
);
CREATE TABLE P_NotificacaoApagadaProfessorLog (
    PK_NotificacaoApagadaProfessorLog INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Assunto VARCHAR(255) NULL,
    FK_NotificacaoProfessor INT NULL,
    FK_ProfessorAlunos INT NULL,
    FK_ProfessorDestinatarioAlunos INT NULL,
    FK_ProfessorDestinatarioProfissional INT NULL,
    FK_ProfessorProfissional INT NULL,
    Hora VARCHAR(255) NULL,
    Ip VARCHAR(255) NULL,
    NIFProfessor VARCHAR(255) NULL,
    NIFProfessorDestinatario VARCHAR(255) NULL,
    Notificacao TEXT NULL,
    Utilizador VARCHAR(255) NULL
);
CREATE TABLE P_NotificacaoProfessor (
    PK_NotificacaoProfessor INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Apagado TINYINT(1) NULL DEFAULT 0,
    ApagadoDestinatario TINYINT(1) NULL DEFAULT 0,
    Assunto VARCHAR(255) NULL,
    Data DATETIME NULL,
    FK_ProfessorAlunos INT NULL,
    FK_ProfessorDestinatarioAlunos INT NULL,
    FK_ProfessorDestinatarioProfissional INT NULL,
    FK_ProfessorProfissional INT NULL,
    Hora VARCHAR(255) NULL,
    NIFProfessor VARCHAR(255) NULL,
    NIFProfessorDestinatario VARCHAR(255) NULL,
    Notificacao TEXT NULL
);

-- Read only through SQL written as text (AlunoService, NewModelPersistence, ENESService).
CREATE TABLE D_PercursoEscolarAluno (
    PK_PercursoEscolarAluno INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT NULL,
    AnoLectivo INT NULL,
    AnoLectivoTexto VARCHAR(255) NULL,
    NomeEscola VARCHAR(255) NULL,
    FK_AnoEscolar INT NULL,
    NomeAnoEscolar VARCHAR(255) NULL,
    FK_NivelEscolar INT NULL
);
CREATE TABLE D_EscolasAgrupamento (
    PK_EscolaAgrupamento INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    NomeEscola VARCHAR(255) NULL
);
CREATE TABLE D_ArquivoIdentificacao (
    PK_ArquivoIdentificacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Descr VARCHAR(255) NULL
);
CREATE TABLE _NewModelPersistence (
    Pk_NewModelPersistence VARCHAR(100) NOT NULL PRIMARY KEY,
    Model LONGTEXT NULL,
    CreatedOn DATETIME NULL,
    ModifiedOn DATETIME NULL
);
