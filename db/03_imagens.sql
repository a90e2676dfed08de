-- Images and documents database (provider SubSonicProviderImagens), in database dbo: DALIMAGENS.

CREATE TABLE I_AnexosNotificacoesProfessores (
    PK_AnexosNotificacoesProfessores INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FicheiroAnexo LONGBLOB NULL,
    FK_NotificacaoProfessor INT NULL,
    NomeAnexo VARCHAR(255) NULL
);
CREATE TABLE I_DocumentosAluno (
    PK_DocumentoAluno INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Assunto VARCHAR(255) NULL,
    DataDocumento DATETIME NULL,
    Documento LONGBLOB NULL,
    Entidade VARCHAR(255) NULL,
    FK_Aluno INT NULL,
    NomeFicheiro VARCHAR(255) NULL
);
CREATE TABLE I_DocumentosSumariosRecorrente (
    PK_DocumentoSumarioProfissional INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Descricao TEXT NULL,
    Documento LONGBLOB NULL,
    FK_Sumario INT NULL,
    NomeFicheiro VARCHAR(255) NULL
);
CREATE TABLE I_EmailEnviadoAnexos (
    PK_EmailEnviadoAnexo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FicheiroAnexo LONGBLOB NULL,
    FK_EmailEnviado INT NULL,
    NomeAnexo VARCHAR(255) NULL
);
CREATE TABLE I_Imagem (
    PK_Imagem INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT NULL,
    Imagem LONGBLOB NULL
);
CREATE TABLE I_LogotiposRelatoriosRecorrente (
    PK_LogotiposRelatoriosRecorrente INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT NULL,
    LogotipoEscola LONGBLOB NULL,
    LogotipoEscolaDireita TINYINT(1) NULL,
    LogotipoFundoSocialEuropeu LONGBLOB NULL,
    LogotipoMinisterio LONGBLOB NULL,
    LogotipoMinisterioTrabalho LONGBLOB NULL
);
