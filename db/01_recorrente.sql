-- Recurrent-teaching database (provider SubSonicProviderInovarRecorrente), in database dbo:
-- the tables of the DAL namespace, with the columns the code uses.

CREATE TABLE C_ComponenteFormacao (
    PK_ComponenteFormacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(255) NULL
);
CREATE TABLE C_Curso (
    PK_Curso INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Abreviatura VARCHAR(255) NULL,
    AnoInicial INT NULL,
    Cod_Me INT NULL,
    CodigoInterno VARCHAR(255) NULL,
    CursoOficial TINYINT(1) NULL DEFAULT 0,
    DataPortaria VARCHAR(255) NULL,
    Duracao INT NULL,
    FamiliaProfissional VARCHAR(255) NULL,
    FK_AreaFormacao INT NULL,
    FK_AreaFormacaoMisi INT NULL,
    FK_Escola INT NULL,
    FK_NivelEnsino INT NULL,
    FK_SistemaEnsino INT NULL,
    FK_TipoAvaliacao INT NULL,
    FK_TipologiaCurso INT NULL,
    Nome VARCHAR(255) NULL,
    Portaria VARCHAR(255) NULL,
    SaidaProfissional VARCHAR(255) NULL
);
CREATE TABLE C_Disciplina (
    PK_Disciplina INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Cod_Misi VARCHAR(255) NULL,
    NomeExtenso VARCHAR(255) NULL,
    ParametroDisciplinaMISI VARCHAR(255) NULL,
    PodeMexerCodMISI TINYINT(1) NULL DEFAULT 0,
    Sigla VARCHAR(255) NULL
);
CREATE TABLE C_DistribuicaoCurricular (
    PK_DistribuicaoCurricular INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Ano INT NULL,
    CargaHorariaMaxima INT NULL,
    FK_Escola INT NULL,
    FK_MatrizCurricular INT NULL,
    Ordem INT NULL
);
CREATE TABLE C_MatrizCurricular (
    PK_MatrizCurricular INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Ativo TINYINT(1) NULL DEFAULT 0,
    CargaHorariaTotal DOUBLE NULL,
    FK_ComponenteFormacao INT NULL,
    FK_Curso INT NULL,
    FK_Disciplina INT NULL,
    FK_GrupoOpcaoDisciplinar INT NULL,
    FK_TipoAvaliacao INT NULL,
    MatrizOficial TINYINT(1) NULL DEFAULT 0,
    Ordem INT NULL,
    TemAvaliacaoExterna TINYINT(1) NULL DEFAULT 0
);
CREATE TABLE C_ModuloCurricular (
    PK_ModuloCurricular INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Codigo VARCHAR(255) NULL,
    Designacao VARCHAR(255) NULL,
    Numero INT NULL
);
CREATE TABLE C_ModuloDisciplina (
    PK_ModuloDisciplina INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_MatrizCurricular INT NULL,
    FK_ModuloCurricular INT NULL
);
CREATE TABLE D_Alineas (
    PK_Alinea INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Descricao TEXT NULL,
    Sigla VARCHAR(255) NULL
);
CREATE TABLE D_AnoLectivo (
    PK_AnoLectivo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Activo TINYINT(1) NULL DEFAULT 0,
    Ano INT NULL,
    AnoLectivo VARCHAR(255) NULL,
    FK_Escola INT NULL,
    P1DataFim DATETIME NULL,
    P1DataInicio DATETIME NULL,
    P2DataFim DATETIME NULL,
    P2DataInicio DATETIME NULL,
    P3DataFim DATETIME NULL,
    P3DataInicio DATETIME NULL,
    PeriodoActivo INT NULL
);
CREATE TABLE D_AnoLectivoTempoLectivo (
    PK_AnoLectivoTempoLectivo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_AnoLectivo INT NULL,
    Tempo INT NULL,
    HoraInicio VARCHAR(255) NULL,
    HoraTermo VARCHAR(255) NULL
);
CREATE TABLE D_Cae (
    PK_Cae INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Dre INT NULL
);
CREATE TABLE D_ClasseProfissaoMISI (
    PK_ClasseProfissaoMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Classe_Profissao VARCHAR(255) NULL,
    CodClasseProf VARCHAR(255) NULL
);
CREATE TABLE D_ConcelhosMISI (
    PK_ConcelhosMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodConc VARCHAR(255) NULL,
    Concelho VARCHAR(255) NULL
);
CREATE TABLE D_Configuracao (
    PK_Configuracao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DocenteLancaNotasExames TINYINT(1) NULL DEFAULT 0,
    FK_Escola INT NULL,
    NumMinutosUmTempo INT NULL,
    OrdemPautasAlfabetica TINYINT(1) NULL DEFAULT 0,
    OrdemTurmaPeloNumeroMatricula TINYINT(1) NULL DEFAULT 0,
    SumariosPorHoraInicioFim TINYINT(1) NULL
);
CREATE TABLE D_DistritosMISI (
    PK_DistritosMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodDist VARCHAR(255) NULL
);
CREATE TABLE D_EncarregadoEducacao (
    PK_EncarregadoEducacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Email VARCHAR(255) NULL,
    Fax VARCHAR(255) NULL,
    FK_CodigoPostal INT NULL,
    FK_Concelho INT NULL,
    FK_Distrito INT NULL,
    FK_FormacaoProfissional INT NULL,
    FK_Freguesia INT NULL,
    FK_Nacionalidade INT NULL,
    FK_Naturalidade INT NULL,
    FK_Profissao INT NULL,
    FK_SituacaoEmprego INT NULL,
    NIF INT NULL,
    Nome VARCHAR(255) NULL,
    Residencia VARCHAR(255) NULL,
    Telefone VARCHAR(255) NULL,
    Telemovel VARCHAR(255) NULL,
    Tipo INT NULL
);
CREATE TABLE D_Escola (
    PK_Escola INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodigoEscola VARCHAR(255) NULL,
    EscolaPrivada TINYINT(1) NULL,
    FK_EscolaMISI INT NULL
);
CREATE TABLE D_EscolasMISI (
    PK_EscolaMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Cod_Escola INT NULL,
    Nome VARCHAR(255) NULL
);
CREATE TABLE D_EscolasPrivadoMISI (
    PK_EscolasPrivadoMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Codigo VARCHAR(255) NULL,
    Designacao VARCHAR(255) NULL
);
CREATE TABLE D_FormacaoAcademicaMISI (
    PK_FormacaoAcademicaMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodFormacao INT NULL
);
CREATE TABLE D_FreguesiasMISI (
    PK_FreguesiasMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodFreg VARCHAR(255) NULL,
    Freguesia VARCHAR(255) NULL
);
CREATE TABLE D_GamaIP (
    PK_GamaIP INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT NULL,
    IPFixo TINYINT(1) NULL DEFAULT 0,
    IPParte_I_II_III VARCHAR(255) NULL,
    IPParte_IV_Fim INT NULL,
    IPParte_IV_Inicio INT NULL
);
CREATE TABLE D_NacionalidadeMISI (
    PK_NacionalidadeMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Sigla VARCHAR(255) NULL
);
CREATE TABLE D_NomeAnoEscolar (
    PK_NomeAnoEscolar INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(255) NULL,
    FK_NivelEnsino INT NOT NULL DEFAULT 0
);
CREATE TABLE D_ParentescoMISI (
    ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Parentesco VARCHAR(255) NULL
);
CREATE TABLE D_ProfissaoMISI (
    PK_ProfissaoMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Classe_id VARCHAR(255) NULL,
    CodProf VARCHAR(255) NULL,
    Profissao VARCHAR(255) NULL,
    IDWingaT INT NULL
);
CREATE TABLE D_SalaParaExame (
    PK_SalaParaExame INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(255) NULL,
    Disponivel TINYINT(1) NULL DEFAULT 0,
    Lutacao INT NULL
);
CREATE TABLE D_SituacaoEmpregoMISI (
    PK_SituacaoEmpregoMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodSitEmp INT NULL
);
CREATE TABLE D_SituacaoMatricula (
    PK_SituacaoMatricula INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Abreviatura VARCHAR(255) NULL,
    Descricao TEXT NULL
);
CREATE TABLE D_TipoContratoMEMISI (
    PK_TipoContratoME INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodME INT NULL,
    Descricao TEXT NULL
);
CREATE TABLE D_TipoFalta (
    PK_TipoFalta INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Letra VARCHAR(255) NULL,
    TipoFalta VARCHAR(255) NULL
);
CREATE TABLE D_TipologiaEscolaMISI (
    PK_TipologiaEscolaMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodigoMISI VARCHAR(255) NULL,
    Descricao TEXT NULL
);
CREATE TABLE D_TipoVacina (
    PK_TipoVacina INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Obrigatoria TINYINT(1) NULL DEFAULT 0,
    Vacina VARCHAR(255) NULL
);
CREATE TABLE DisciplinasMISI (
    PK_DisciplinasMISI INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodDisc VARCHAR(255) NULL,
    Disciplina VARCHAR(255) NULL,
    Sec_Profissional VARCHAR(255) NULL
);
CREATE TABLE M_ActasDireccaoCurso (
    PK_ActaDireccaoCurso INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Acta TEXT NULL,
    Data DATETIME NULL,
    FK_Curso INT NULL,
    FK_Presidente INT NULL,
    FK_Secretario INT NULL,
    Hora VARCHAR(255) NULL,
    ActaBloqueada TINYINT(1) NULL
);
CREATE TABLE M_ActasDireccaoCursoOrdemTrabalhos (
    PK_ActaDireccaoCursoOrdemTrabalhos INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_ActaDireccaoCurso INT NULL,
    OrdemTrabalhos TEXT NULL
);
CREATE TABLE M_ActasDireccaoCursoOutrosElementos (
    PK_ActaDireccaoCursoOutrosElementos INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Disciplina VARCHAR(255) NULL,
    FK_ActaDireccaoCurso INT NULL,
    Professor VARCHAR(255) NULL
);
CREATE TABLE M_EpocaRecuperacao (
    PK_EpocaRecuperacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Activo TINYINT(1) NULL DEFAULT 0,
    Ano INT NULL,
    AnoLectivo VARCHAR(255) NULL,
    Bloqueado TINYINT(1) NULL DEFAULT 0,
    FK_Escola INT NULL,
    NomeEpoca VARCHAR(255) NULL
);
CREATE TABLE M_EquipaPedagogicaActas (
    PK_EquipaPedagogicaActas INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Acta TEXT NULL,
    ActaBloqueada TINYINT(1) NULL DEFAULT 0,
    Data DATETIME NULL,
    FK_Presidente INT NULL,
    FK_Secretario INT NULL,
    FK_Turma INT NULL,
    Hora VARCHAR(255) NULL
);
CREATE TABLE M_EquipaPedagogicaActasOrdemTrabalhos (
    PK_EquipaPedagogicaActasOrdemTrabalhos INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_EquipaPedagogicaActas INT NULL,
    OrdemTrabalhos TEXT NULL
);
CREATE TABLE M_EquipaPedagogicaActasOutrosElementos (
    PK_EquipaPedagogicaActasOutrosElementos INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Disciplina VARCHAR(255) NULL,
    FK_EquipaPedagogicaActas INT NULL,
    Professor VARCHAR(255) NULL
);
CREATE TABLE M_EstatutoAlunoMedidasCorrectivas (
    PK_EstatutoAlunoMedidasCorrectivas INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Avaliacao VARCHAR(255) NULL,
    Data DATETIME NULL,
    FaltasInJustificadasRecupera INT NULL,
    FaltasJustificadasRecupera INT NULL,
    FK_Matricula INT NULL,
    FK_MatrizCurricular INT NULL,
    Modalidade VARCHAR(255) NULL
);
CREATE TABLE M_EstatutoAlunoProvasRecuperacao (
    PK_EstatutoAlunoProvasRecuperacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Avaliacao VARCHAR(255) NULL,
    Data DATETIME NULL,
    FaltasInJustificadasRecupera INT NULL,
    FaltasJustificadasRecupera INT NULL,
    FK_Matricula INT NULL,
    FK_MatrizCurricular INT NULL,
    Modalidade VARCHAR(255) NULL
);
CREATE TABLE M_ExameRecuperacao (
    PK_ExameRecuperacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DataExEscrito DATETIME NULL,
    DataExOral DATETIME NULL,
    FK_Disciplina INT NULL,
    FK_EpocaRecuperacao INT NULL,
    FK_GrupoOpcaoDisciplinar INT NULL,
    HoraExEscrito VARCHAR(255) NULL,
    HoraExOral VARCHAR(255) NULL,
    IDsModulos VARCHAR(255) NULL,
    SalaExEscrito VARCHAR(255) NULL,
    SalaExOral VARCHAR(255) NULL,
    SujeitoExameOral TINYINT(1) NULL DEFAULT 0
);
CREATE TABLE M_GrupoAulasConjuntas (
    PK_GrupoAulasConjuntas INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_OfertaTurnoProfessor INT NULL,
    Grupo INT NULL
);
CREATE TABLE M_Habilitacao (
    PK_Habilitacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Matricula INT NULL,
    MediaCurso DECIMAL(18,4) NULL
);
CREATE TABLE M_HabilitacoesRecorrente (
    PK_HabilitacoesRecorrente INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AnoLectivoConclusao INT NULL,
    Data DATETIME NULL,
    DataCartaCurso DATETIME NULL,
    FK_Aluno INT NULL,
    FK_Curso INT NULL,
    MediaAcessoES DECIMAL(18,4) NULL,
    MediaCurso DECIMAL(18,4) NULL,
    NomeCurso VARCHAR(255) NULL,
    TermoFolha VARCHAR(255) NULL,
    TermoLivro VARCHAR(255) NULL
);
CREATE TABLE M_HabilitacoesRecorrenteDisciplinas (
    PK_HabilitacoesRecorrenteDisciplinas INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    ClassificacaoFinal INT NULL,
    FK_Componente INT NULL,
    FK_Disciplina INT NULL,
    FK_DisciplinaDisciplina INT NULL,
    FK_GrupoOpcaoDisciplina INT NULL,
    FK_GrupoOpcaoDisciplinar INT NULL,
    FK_HabilitacoesRecorrente INT NULL,
    NomeDisciplina VARCHAR(255) NULL
);
CREATE TABLE M_HabilitacoesRecorrenteDisciplinasModulos (
    PK_HabilitacoesRecorrenteDisciplinasModulos INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AprovacaoAdministrativa TINYINT(1) NULL DEFAULT 0,
    DataNota DATETIME NULL,
    FK_Alinea INT NULL,
    FK_HabilitacoesRecorrenteDisciplinas INT NULL,
    FK_Modulo INT NULL,
    FK_ModuloDisciplina INT NULL,
    FK_Situacao INT NULL,
    Nome VARCHAR(255) NULL,
    Nota INT NULL,
    NotaEquivalencia TINYINT(1) NULL DEFAULT 0,
    ProvaRecuperacao TINYINT(1) NULL DEFAULT 0
);
CREATE TABLE M_HorarioDatas (
    PK_HorarioDatas INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Data DATETIME NULL,
    FK_OfertaCurricular INT NULL,
    FK_OfertaTurno INT NULL,
    FK_Turma INT NULL,
    TempoLectivo INT NULL
);
CREATE TABLE M_InscricaoExame (
    PK_InscricaoExame INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AdmitidoExameOral TINYINT(1) NULL DEFAULT 0,
    DataAvaliacao DATETIME NULL,
    Faltou TINYINT(1) NULL DEFAULT 0,
    FaltouOral TINYINT(1) NULL DEFAULT 0,
    FK_Aluno INT NULL,
    FK_ExameRecuperacao INT NULL,
    Nota INT NULL,
    NotaEscrita INT NULL,
    NotaOral INT NULL
);
CREATE TABLE M_InteracaoSIGELOG (
    PK_InteracaoSIGELOG INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AnoLectivo INT NULL,
    DataInteracao DATETIME NULL,
    EnderecoIP VARCHAR(255) NULL,
    FK_Turma INT NULL,
    Tipo VARCHAR(255) NULL,
    Utilizador VARCHAR(255) NULL
);
CREATE TABLE M_LinhaMatricula (
    PK_LinhaMatricula INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Activo TINYINT(1) NULL DEFAULT 0,
    ClassificacaoFinal INT NULL,
    DataEstado DATETIME NULL,
    DataSituacao DATETIME NULL,
    EstadoMatricula VARCHAR(255) NULL,
    FK_Matricula INT NULL,
    FK_OfertaTurno INT NULL,
    FK_SituacaoMatricula INT NULL,
    OrigemEstado INT NULL,
    Sintese1Periodo TEXT NULL,
    Sintese2Periodo TEXT NULL,
    Sintese3Periodo TEXT NULL
);
CREATE TABLE M_LinhaMatriculaFalta (
    PK_LinhaMatriculaFalta INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DataFalta DATETIME NULL,
    FK_LinhaMatricula INT NULL
);
CREATE TABLE M_LinhaMatriculaModulo (
    PK_LinhaMatriculaModulo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Data DATETIME NULL,
    FK_LinhaMatricula INT NULL,
    FK_Modulo INT NULL,
    Nota INT NULL
);
CREATE TABLE M_Log (
    PK_Log INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Assuntos TEXT NULL,
    CreatedBy VARCHAR(255) NULL,
    Data DATETIME NULL,
    Descricao TEXT NULL,
    ProgressKey VARCHAR(255) NULL,
    CreatedOn DATETIME NULL,
    ModifiedOn DATETIME NULL,
    ModifiedBy VARCHAR(255) NULL
);
CREATE TABLE M_Matricula (
    PK_Matricula INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AbandonouApoio TINYINT(1) NULL DEFAULT 0,
    ActividadeOrientacao TINYINT(1) NULL DEFAULT 0,
    AlunoComNEE TINYINT(1) NULL DEFAULT 0,
    AutorizaSairAcompanhado TINYINT(1) NULL DEFAULT 0,
    AutorizaSairAlmoco TINYINT(1) NULL,
    AutorizaSairFuros TINYINT(1) NULL DEFAULT 0,
    AutorizaSairIntervalos TINYINT(1) NULL DEFAULT 0,
    AutorizaSairLivre TINYINT(1) NULL,
    AutorizaSairTempo TINYINT(1) NULL,
    Capitacao_Desenvolvimento DOUBLE NULL,
    CreatedOn DATETIME NULL,
    DataInicioContrato DATETIME NULL,
    DataMatricula DATETIME NULL,
    DataTrabalhadorEstudante DATETIME NULL,
    Despacho50_2005 INT NULL,
    Encaminhamento_Cooperacao VARCHAR(255) NULL,
    EncarregadoEducacao INT NULL,
    EscalaoAbonoFamilia INT NULL,
    EscalaoAse VARCHAR(255) NULL,
    EscalaoEIniciativas VARCHAR(255) NULL,
    EscolaEnsinoRegular_Patrocinio VARCHAR(255) NULL,
    ExportarAlunoMISI TINYINT(1) NULL DEFAULT 0,
    FK_Aluno INT NULL,
    FK_ContratoME INT NULL,
    Grau_Patrocinio VARCHAR(255) NULL,
    HorasActividade INT NULL,
    HorasApoio DOUBLE NULL,
    IDRegime_Patrocinio INT NULL,
    Inicio_Cooperacao DATETIME NULL,
    MatriculaActiva TINYINT(1) NULL DEFAULT 0,
    NumeroOrdemTurma INT NULL,
    Observacoes TEXT NULL,
    Presencial TINYINT(1) NULL DEFAULT 0,
    ReduzTurma INT NULL,
    TemComputador TINYINT(1) NULL DEFAULT 0,
    TemInternet TINYINT(1) NULL DEFAULT 0,
    TrabalhadorEstudante TINYINT(1) NULL DEFAULT 0,
    UsaTransporte TINYINT(1) NULL DEFAULT 0,
    Validade_Cooperacao DATETIME NULL,
    Zona INT NULL,
    CreatedBy VARCHAR(255) NULL,
    ModifiedOn DATETIME NULL,
    ModifiedBy VARCHAR(255) NULL
);
CREATE TABLE M_MatriculaComportamentoAluno (
    PK_MatriculaComportamentoAluno INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Comportamento TEXT NULL,
    Data DATETIME NULL,
    FK_Disciplina INT NULL,
    FK_Matricula INT NULL,
    FK_Professor INT NULL,
    FK_Turma INT NULL,
    Grau INT NULL
);
CREATE TABLE M_MatriculaTransferida (
    PK_MatriculaTransferida INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CodigoEscola INT NULL,
    FK_Matricula INT NULL,
    FK_TipologiaEscolaMISI INT NULL,
    NomeEscola VARCHAR(255) NULL
);
CREATE TABLE M_OfertaCurricular (
    PK_OfertaCurricular INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CargaHoraria INT NULL,
    FK_Escola INT NULL,
    FK_MatrizCurricular INT NULL,
    FK_Turma INT NULL,
    NumMaxFaltInjustificadas INT NULL,
    NumMaximoFaltas INT NULL,
    Ordem INT NULL
);
CREATE TABLE M_OfertaTurno (
    PK_OfertaTurno INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_OfertaCurricular INT NULL,
    Numero INT NULL
);
CREATE TABLE M_SalaNoExame (
    PK_SalaNoExame INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_ExameRecuperacao INT NULL,
    FK_SalaParaExame INT NULL,
    Lutacao INT NULL,
    Ordem INT NULL
);
CREATE TABLE M_TempoTipoFalta (
    PK_TempoTipoFalta INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_LinhaMatriculaFalta INT NULL,
    FK_TipoFalta INT NULL,
    Tempo INT NULL
);
CREATE TABLE M_Turma (
    PK_Turma INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AnoLectivo INT NULL,
    Designacao VARCHAR(255) NULL,
    DTDiaSemanaAtende INT NULL,
    ExportarMISI TINYINT(1) NULL DEFAULT 0,
    FK_Ano INT NULL,
    FK_ProfessorDirectorCurso INT NULL,
    FK_ProfessorDirectorTurma INT NULL,
    FK_TempoLectivoDTTempoAtende INT NULL,
    Global TINYINT(1) NULL DEFAULT 0,
    NumeroOfertaCurso INT NULL
);
CREATE TABLE P_Professor (
    PK_Professor INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Apagado TINYINT(1) NULL DEFAULT 0,
    Email VARCHAR(255) NULL,
    FK_Escola INT NULL,
    Nome VARCHAR(255) NULL,
    NomeReduzido VARCHAR(255) NULL,
    NumBI VARCHAR(255) NULL,
    NumeroContribuinte VARCHAR(255) NULL,
    Telefone VARCHAR(255) NULL,
    ProfessorExterno TINYINT(1) NULL DEFAULT 0,
    CreatedOn DATETIME NULL,
    CreatedBy VARCHAR(255) NULL,
    ModifiedOn DATETIME NULL,
    ModifiedBy VARCHAR(255) NULL
);
CREATE TABLE P_ProfessorAgenda (
    PK_ProfessorAgenda INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CreatedOn DATETIME NULL,
    Data DATETIME NULL,
    Descricao TEXT NULL,
    FK_AnoLectivoTempoLectivo INT NULL,
    FK_Disciplina INT NULL,
    FK_Professor INT NULL,
    FK_Turma INT NULL,
    HoraInicio VARCHAR(255) NULL,
    HoraTermo VARCHAR(255) NULL,
    CreatedBy VARCHAR(255) NULL,
    ModifiedOn DATETIME NULL,
    ModifiedBy VARCHAR(255) NULL
);
CREATE TABLE P_ProfessorCargaHoraria (
    PK_ProfessorCargaHoraria INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    CargaHoraria INT NULL,
    FK_Disciplina INT NULL,
    FK_OfertaTurno INT NULL,
    FK_Professor INT NULL,
    FK_Turma INT NULL
);
CREATE TABLE P_ProfessorExameRecuperacao (
    PK_ProfessorExameRecuperacao INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_ExameRecuperacao INT NULL,
    FK_Professor INT NULL
);
CREATE TABLE P_ProfessorSumario (
    PK_ProfessorSumario INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DataGravacao DATETIME NULL,
    DataSumario DATETIME NULL,
    DescricaoSumario TEXT NULL,
    FK_Disciplina INT NULL,
    FK_DistribuicaoModulo INT NULL,
    FK_OfertaTurno INT NULL,
    FK_Professor INT NULL,
    FK_TempoLectivo INT NULL,
    FK_Turma INT NULL,
    HoraFim VARCHAR(255) NULL,
    HoraInicio VARCHAR(255) NULL,
    ModifiedOn DATETIME NULL,
    NumeroSumario INT NULL,
    SumarioAulasConjuntas TEXT NULL,
    CreatedOn DATETIME NULL,
    CreatedBy VARCHAR(255) NULL,
    ModifiedBy VARCHAR(255) NULL
);
CREATE TABLE P_ProfessorSumarioApagados (
    PK_ProfessorSumarioApagados INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DataSumario DATETIME NULL,
    Descricao TEXT NULL,
    EnderecoIP VARCHAR(255) NULL,
    FK_Disciplina INT NULL,
    FK_DistribuicaoModulo INT NULL,
    FK_OfertaTurno INT NULL,
    FK_Professor INT NULL,
    FK_Sumario INT NULL,
    FK_TempoLectivo INT NULL,
    FK_Turma INT NULL,
    FK_Utilizador INT NULL,
    HoraFim VARCHAR(255) NULL,
    HoraInicio VARCHAR(255) NULL,
    NumeroSumario INT NULL,
    TipoUtilizador VARCHAR(255) NULL
);
CREATE TABLE P_ProfessorSumarioLog (
    PK_ProfessorSumarioLog INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DataSumario DATETIME NULL,
    DataSumarioInicial DATETIME NULL,
    Descricao TEXT NULL,
    DescricaoInicial TEXT NULL,
    EnderecoIP VARCHAR(255) NULL,
    FK_Disciplina INT NULL,
    FK_DisciplinaInicial INT NULL,
    FK_DistribuicaoModulo INT NULL,
    FK_DistribuicaoModuloInicial INT NULL,
    FK_OfertaTurno INT NULL,
    FK_OfertaTurnoInicial INT NULL,
    FK_Professor INT NULL,
    FK_ProfessorInicial INT NULL,
    FK_Sumario INT NULL,
    FK_TempoLectivo INT NULL,
    FK_TempoLectivoInicial INT NULL,
    FK_Turma INT NULL,
    FK_TurmaInicial INT NULL,
    FK_Utilizador INT NULL,
    HoraFim VARCHAR(255) NULL,
    HoraFimInicial VARCHAR(255) NULL,
    HoraInicio VARCHAR(255) NULL,
    HoraInicioInicial VARCHAR(255) NULL,
    NumeroSumario INT NULL,
    NumeroSumarioInicial INT NULL,
    TipoUtilizador VARCHAR(255) NULL
);
CREATE TABLE P_ProfessorTurno (
    PK_ProfessorTurno INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Activo TINYINT(1) NULL DEFAULT 0,
    Fim DATETIME NULL,
    FK_OfertaTurno INT NULL,
    FK_Professor INT NULL,
    FK_ProfessorSubstitui INT NULL,
    Inicio DATETIME NULL
);
CREATE TABLE P_SumarioDTurmaDCurso (
    PK_SumarioDTurmaDCurso INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    AnoLectivo INT NULL,
    DataSumario DATETIME NULL,
    FK_Professor INT NULL,
    FK_Turma INT NULL,
    Sumario TEXT NULL,
    TipoSumario VARCHAR(255) NULL
);
CREATE TABLE RM_ControloAcesso (
    PK_ControloAcesso INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    DataEntrada DATETIME NULL,
    DataSaida DATETIME NULL,
    EnderecoIP VARCHAR(255) NULL,
    FK_Utilizador INT NULL,
    TipoUtilizador VARCHAR(255) NULL
);
CREATE TABLE RM_Perfil (
    PK_Perfil INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(255) NULL
);
CREATE TABLE RM_Utilizador (
    PK_Utilizador INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Email VARCHAR(255) NULL,
    Escola INT NULL,
    FK_Professor INT NULL,
    Login VARCHAR(255) NULL,
    NomeUtilizador VARCHAR(255) NULL,
    Password VARCHAR(255) NULL
);
CREATE TABLE RM_UtilizadorEmPerfil (
    PK_UtilizadorEmPerfil INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Perfil INT NULL,
    FK_Utilizador INT NULL
);
CREATE TABLE RM_UtilizadoresApagados (
    PK_UtilizadoresApagados INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT NULL,
    FK_Professor INT NULL,
    FK_Utilizador INT NULL,
    Login VARCHAR(255) NULL,
    NomeUtilizador VARCHAR(255) NULL,
    Password VARCHAR(255) NULL,
    Perfis VARCHAR(255) NULL
);
CREATE TABLE T_CODIGOS_POSTAIS (
    ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    Codigo VARCHAR(255) NULL,
    CP3 VARCHAR(255) NULL,
    IDCodigoPostal_Winga INT NULL,
    Localidade VARCHAR(255) NULL
);

-- Read only through SQL written as text (RecuperacaoHabilitacoesServiceNew, UtilService, MigradorIdentificacao).
CREATE TABLE M_LinhaMatriculaModulo_tmp (
    FK_LinhaMatricula INT NULL,
    FK_DistribuicaoModulo INT NULL,
    Nota INT NULL,
    DataNota DATETIME NULL,
    ProvaRecuperacao TINYINT(1) NULL DEFAULT 0,
    NotaPorEquivalencia TINYINT(1) NULL DEFAULT 0
);
CREATE TABLE M_DistribuicaoModulo_tmp (
    PK_DistribuicaoModulo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    FK_ModuloCurricular INT NULL
);
CREATE TABLE D_ProfissoesExemplosMISI (
    ID_Prof_4 INT NULL,
    Profissao VARCHAR(255) NULL
);
CREATE TABLE D_TipoTransporte (PK_TipoTransporte INT NOT NULL AUTO_INCREMENT PRIMARY KEY);
CREATE TABLE D_SistemaSaude (PK_SistemaSaude INT NOT NULL AUTO_INCREMENT PRIMARY KEY);
CREATE TABLE D_TipoAbonoFamilia (PK_TipoAbonoFamilia INT NOT NULL AUTO_INCREMENT PRIMARY KEY);
