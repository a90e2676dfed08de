Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>J80 MISI export support, J81 ENES export, J90 MISI migration, J91 query helpers, J92 formatting helpers.</summary>
<Collection("db")>
Public Class ExportacoesTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for every fact, so this runs before each test. The
    ''' expected strings below depend on it: day-first dates joined by slashes in the MISI situation
    ''' values, and the comma decimal that CDouble reads in "2,5".
    ''' </summary>
    Public Sub New()
        ' Dates and numbers are formatted as under pt-PT (the fixture sets it on its own thread only).
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-PT")
    End Sub

    ''' <summary>A class with one curricular offer (and shift) per subject of the course; returns the shifts.</summary>
    Private Shared Function Turma(id As Integer, ano As Integer, anoLectivo As Integer, nome As String, escola As Integer, curso As Integer, ParamArray disciplinas() As Integer) As List(Of Long)
        ' The class row goes in before the loop because every offer created there points at it
        ' through FK_Turma. ano is the school-year id and anoLectivo the lective year.
        Database.Exec("INSERT INTO M_Turma (PK_Turma, AnoLectivo, Designacao, FK_Ano) VALUES (@p0, @p1, @p2, @p3)", id, anoLectivo, nome, ano)
        Dim turnos As New List(Of Long)
        For Each d In disciplinas
            ' Each subject gets its own curricular-matrix row for the course. The value
            ' Database.Exec returns for this insert is used as that row's key by the distribution
            ' and offer inserts that follow.
            Dim matriz = Database.Exec("INSERT INTO C_MatrizCurricular (FK_Curso, FK_Disciplina) VALUES (@p0, @p1)", curso, d)
            ' The distribution row ties the same matrix row to the school. The offer below repeats
            ' the school id.
            Database.Exec("INSERT INTO C_DistribuicaoCurricular (FK_MatrizCurricular, FK_Escola) VALUES (@p0, @p1)", matriz, escola)
            ' Every offer is given a fixed workload of 3.
            Dim oferta = Database.Exec("INSERT INTO M_OfertaCurricular (FK_Turma, FK_MatrizCurricular, FK_Escola, CargaHoraria) VALUES (@p0, @p1, @p2, 3)", id, matriz, escola)
            ' Each offer gets one shift numbered 1. Its key is collected in subject order, so
            ' Matricula can pair the n-th shift with the n-th situation pair it receives.
            turnos.Add(Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", oferta))
        Next
        ' With no subjects passed, the list is empty and Matricula then writes an enrolment with
        ' no lines.
        Return turnos
    End Function

    ''' <summary>An enrolment with one line per shift, each line in the situation given (with its date, or Nothing).</summary>
    Private Shared Function Matricula(aluno As Integer, turnos As List(Of Long), escalao As String, ParamArray situacoes() As Object) As Long
        ' Every enrolment gets contract 707001 and the same fixed enrolment date. That contract id
        ' matches the D_TipoContratoMEMISI row inserted by the first test, whose CodME 3 is the
        ' IDContrato expected there. The enrolment date is the one reported for a student still
        ' enrolled.
        Dim m = Database.Exec("INSERT INTO M_Matricula (FK_Aluno, FK_ContratoME, EscalaoAse, CreatedOn, DataMatricula) VALUES (@p0, 707001, @p1, '2714-09-15', '2714-09-15')", aluno, escalao)
        ' situacoes is read in pairs. Element 2*i is the situation id of the i-th shift's line and
        ' 2*i+1 its date. For example, two shifts take four values such as 1, Nothing, 2 and a
        ' date. Passing fewer than two values per shift raises IndexOutOfRangeException.
        For i = 0 To turnos.Count - 1
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula, DataSituacao) VALUES (@p0, @p1, @p2, @p3)", m, turnos(i), situacoes(2 * i), situacoes(2 * i + 1))
        Next
        ' The enrolment key is returned so tests can attach transfers, qualifications and checks
        ' to it.
        Return m
    End Function

    <Fact>
    Public Sub MisiCodesAndSubjectEquivalenceTable()
        ' Five MISI lookup rows share id 707001, so one id serves every code lookup below. Both
        ' subjects start with Cod_Misi '0' and PodeMexerCodMISI 1, and both are expected on the
        ' still-to-code list. Of the two DisciplinasMISI rows, only the one with Sec_Profissional
        ' set is expected in the professional list at the end.
        Database.Exec("INSERT INTO D_NacionalidadeMISI (PK_NacionalidadeMISI, Sigla) VALUES (707001, 'E7P'); INSERT INTO D_FormacaoAcademicaMISI (PK_FormacaoAcademicaMISI, CodFormacao) VALUES (707001, 7);
            INSERT INTO D_ProfissaoMISI (PK_ProfissaoMISI, CodProf) VALUES (707001, 'E7-21'); INSERT INTO D_SituacaoEmpregoMISI (PK_SituacaoEmpregoMISI, CodSitEmp) VALUES (707001, 2);
            INSERT INTO D_TipoContratoMEMISI (PK_TipoContratoME, CodME, Descricao) VALUES (707001, 3, 'E7-Contrato');
            INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso, Cod_Misi, PodeMexerCodMISI) VALUES (707101, 'E7-Fisica', '0', 1), (707102, 'E7-Artes', '0', 1);
            INSERT INTO DisciplinasMISI (CodDisc, Disciplina, Sec_Profissional) VALUES ('E7M', 'E7-Mecanica', 'x'), ('E7L', 'E7-Latim', NULL)")
        Dim s As New MISIService()
        Assert.Equal("E7P", s.DaAbreviaturaPaisNaturalidadeNacionalidade(707001))
        Assert.Equal(7, s.DaCodigoFormacaoAcademica(707001))
        Assert.Equal("E7-21", s.DaCodigoProfissao(707001))
        Assert.Equal(2, s.DaCodigoSituacaoEmprego(707001))

        ' This builds class 707110 (school-year id 15, lective year 2714), with one shift for each
        ' of subjects 707101 and 707102. The enrolment puts both lines in situation 1 with no
        ' date.
        Matricula(707051, Turma(707110, 15, 2714, "B", 707, 707100, 707101, 707102), "", 1, Nothing, 1, Nothing)
        Dim turmas = s.DaTurmasDisciplinasAluno(707051, 2714)
        Dim t = Assert.Single(turmas)
        ' The expected key joins four parts with underscores. It starts with the class id and ends
        ' with the class name.
        Assert.Equal("707110_11_2_B", t.Chave)
        Assert.Equal(3, t.IDContrato)
        ' The ids are sorted before comparing, so the check does not depend on the order in which
        ' the service lists the subjects.
        Assert.Equal({707101, 707102}, t.ListaDisciplinas.Select(Function(d) d.IDDisciplina).OrderBy(Function(x) x).ToArray())
        Assert.Equal(1, s.DaNumeroMatriculasAlunos(707051, 707110))

        ' The to-code list is expected in subject-name order, which is why index 0 is the Artes
        ' subject and index 1 the Fisica subject in the edits that follow.
        Dim porCodificar = s.DaTabelaEquivalenciaDisciplinasMISI_SoExportacao(2714)
        Assert.Equal({"E7-Artes", "E7-Fisica"}, porCodificar.Select(Function(d) d.NomeDisciplina).ToArray())
        ' The codes are set on the returned objects and written back in one call. Only the second
        ' object also gets a MISI parameter.
        porCodificar(0).Cod_ME = "5022"
        porCodificar(1).Cod_ME = "5021"
        porCodificar(1).Parametro_DisciplinaMISI = "E7-P"
        s.GravaEquivalenciaDisciplinasMISI(porCodificar)

        ' Once coded, neither subject is on the to-code list, so the list for 2714 comes back
        ' empty.
        Assert.Empty(s.DaTabelaEquivalenciaDisciplinasMISI_SoExportacao(2714))
        ' The full equivalence table also holds rows from other tests in the shared database,
        ' hence the E7- filter.
        Dim tabela = s.DaTabelaEquivalenciaDisciplinasMISI().Where(Function(d) d.NomeDisciplina.StartsWith("E7-")).ToList()
        ' An unset Parametro_DisciplinaMISI prints as nothing, so the Artes entry ends in a bare
        ' colon.
        Assert.Equal({"E7-Artes:5022:", "E7-Fisica:5021:E7-P"}, tabela.Select(Function(d) d.NomeDisciplina & ":" & d.Cod_ME & ":" & d.Parametro_DisciplinaMISI).ToArray())
        Dim prof = s.DaListaDisciplinasProfissionaisMISI().Where(Function(d) d.NomeDisciplina.StartsWith("E7-")).ToList()
        ' Only the DisciplinasMISI row with Sec_Profissional set is expected. It comes back with
        ' PK 0, its Disciplina text as the name, and its CodDisc as Cod_ME.
        Assert.Equal({"0:E7-Mecanica:E7M"}, prof.Select(Function(d) d.PK_Disciplina & ":" & d.NomeDisciplina & ":" & d.Cod_ME).ToArray())
    End Sub

    <Fact>
    Public Sub MisiEnrolmentSituationAndCourseConclusionCodes()
        Database.Exec("INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso, Cod_Misi) VALUES (707111, 'E7-Mat', '1'), (707112, 'E7-Port', '2');
            INSERT INTO D_TipologiaEscolaMISI (PK_TipologiaEscolaMISI, CodigoMISI, Descricao) VALUES (707001, 'T5', 'E7-Tipologia')")
        ' School-year id 16 is used so that the course-conclusion checks further down apply to
        ' these enrolments.
        Dim turnos = Turma(707120, 16, 2716, "E7-12C", 707, 707100, 707111, 707112)
        Dim s As New MISIService()
        ' The limit is given as a day-month-year string with dashes, and the situation dates below
        ' are compared against it.
        Dim limite = "30-06-2717"

        Dim inscrito = Matricula(707052, turnos, "", 1, Nothing, 2, #2/1/2717#)
        ' The result joins four parts with '#': the situation code, its date, the destination
        ' school name and the typology code. A student still enrolled gets code 1 with the
        ' enrolment date and two empty parts.
        Assert.Equal("1#15/09/2714##", s.DaValoresSituacaoMatriculaAluno(inscrito, limite))
        Dim transferidoDepois = Matricula(707053, turnos, "", 2, #8/1/2717#, 4, #3/1/2717#)
        Assert.Equal("1#15/09/2714##", s.DaValoresSituacaoMatriculaAluno(transferidoDepois, limite))
        Dim transferido = Matricula(707054, turnos, "", 3, #2/1/2717#, 4, Nothing)
        Database.Exec("INSERT INTO M_MatriculaTransferida (FK_Matricula, NomeEscola, FK_TipologiaEscolaMISI) VALUES (@p0, 'E7-Escola Nova', 707001)", transferido)
        ' Situation 3 before the limit, plus a transfer record, gives code 8. It carries the
        ' situation date, the new school's name and the typology's CodigoMISI T5 taken from the
        ' D_TipologiaEscolaMISI row.
        Assert.Equal("8#01/02/2717#E7-Escola Nova#T5", s.DaValoresSituacaoMatriculaAluno(transferido, limite))
        Dim excluido = Matricula(707055, turnos, "", 4, #3/1/2717#, 4, #3/1/2717#)
        ' With both lines in situation 4, dated before the limit, the expected code is 9 with that
        ' date and no school.
        Assert.Equal("9#01/03/2717##", s.DaValoresSituacaoMatriculaAluno(excluido, limite))

        ' True is expected only for the enrolment whose lines are all in situation 4. The one with
        ' a single line in situation 4 gives False.
        Assert.True(s.VerificaAlunoExcluidoFaltasTodasDisciplinas(excluido))
        Assert.False(s.VerificaAlunoExcluidoFaltasTodasDisciplinas(transferidoDepois))
        ' With the second argument True, the transferred enrolment (situations 3 and 4) still
        ' gives False, while the fully excluded one stays True.
        Assert.False(s.VerificaAlunoExcluidoFaltasTodasDisciplinas(transferido, True))
        Assert.True(s.VerificaAlunoExcluidoFaltasTodasDisciplinas(excluido, True))

        ' 12th year: approved from 10, failed below, still attending without an average (or with 0); other years attend.
        Database.Exec("INSERT INTO M_Habilitacao (FK_Matricula, MediaCurso) VALUES (@p0, 14.5), (@p1, 8), (@p2, 0)", inscrito, transferidoDepois, transferido)
        ' Worked through the rule above: average 14.5 gives 4 and average 8 gives 5. Average 0
        ' gives 10. The excluded enrolment has no M_Habilitacao row at all and also gives 10.
        Assert.Equal({4, 5, 10, 10}, {inscrito, transferidoDepois, transferido, excluido}.Select(Function(m) s.DaCodMISISituacaoMatriculaConcluiuCurso(CInt(m))).ToArray())
        ' This class has school-year id 14, so the average of 16 set below is expected to give 10,
        ' not the approved code.
        Dim decimo = Matricula(707056, Turma(707121, 14, 2716, "E7-10C", 707, 707100, 707111), "", 1, Nothing)
        Database.Exec("INSERT INTO M_Habilitacao (FK_Matricula, MediaCurso) VALUES (@p0, 16)", decimo)
        Assert.Equal(10, s.DaCodMISISituacaoMatriculaConcluiuCurso(CInt(decimo)))
    End Sub

    <Fact>
    Public Sub EnesExportBuildsFixedWidthRecordsOfTheSchoolsTwelfthGraders()
        ' INSERT IGNORE leaves year 16 alone if another test already inserted it. Student 707061
        ' has full identity, parent and residence data, with a CR/LF inside the address. 707062
        ' has document type 5, a 12-character document and nothing else. 707063 is enrolled only
        ' in a class of school 709.
        Database.Exec("INSERT IGNORE INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (16, '12');
            INSERT INTO C_Curso (PK_Curso, Nome, CodigoInterno, FK_SistemaEnsino) VALUES (707200, 'E7-Ciencias e Tecnologias', '1', 2);
            INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso) VALUES (707201, 'E7-Quimica');
            INSERT INTO D_ArquivoIdentificacao (PK_ArquivoIdentificacao, Descr) VALUES (707001, 'E7-Arquivo de Lisboa');
            INSERT INTO D_FreguesiasMISI (PK_FreguesiasMISI, CodFreg, Freguesia) VALUES (707001, '990101', 'E7-Estrangeiro');
            INSERT INTO T_CODIGOS_POSTAIS (ID, Codigo, CP3, Localidade) VALUES (707001, '4000', '123', 'E7-Porto');
            INSERT INTO I_IdentAluno (PK_IdentAluno, Nome, NumeroProcesso, Sexo, Nascimento, ID_TipoDocIdent, OutroDocIdent, DATA_BI, ID_Arquivo, PAI, MAE, ID_Freguesia_Residencia, ID_Codigo_Postal, RESIDENCIA, TELEFONE1) VALUES
              (707061, 'E7-Ana   Maria  Silva', 7061, 'F', '2698-03-07', 1, '12345678', '2712-01-20', 707001, 'E7-Pai', 'E7-Mae', 707001, 707001, CONCAT('Rua A', CHAR(13), CHAR(10), 'n 5'), '912345678'),
              (707062, 'E7-Rui Sousa', 7062, 'M', NULL, 5, '1234567890AB', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL),
              (707063, 'E7-Eva Outra', 7063, 'F', NULL, 1, '87654321', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL)")
        ' The class belongs to school 708, the school the export is asked for below.
        Dim turnos = Turma(707210, 16, 2715, "E7-12A", 708, 707200, 707201)
        ' The two ASE bracket strings differ in form. The records below are expected to end in A
        ' for "POPH A" and in N for "b".
        Matricula(707061, turnos, "POPH A", 1, Nothing)
        Matricula(707062, turnos, "b", 1, Nothing)
        ' This class is in school 709, so 707063 is expected missing from the school-708 list.
        Matricula(707063, Turma(707211, 16, 2715, "E7-12Z", 709, 707200, 707201), "A", 1, Nothing)

        Dim s As New ENESService()
        ' The rows are sorted by student id before checking. Anos is expected to carry the class
        ' name, and Nome keeps the repeated spaces at this stage.
        Dim alunos = s.DaListaAlunosExportarEnes(2715, 708).OrderBy(Function(a) a.PK_Aluno).ToList()
        Assert.Equal({"707061:E7-Ana   Maria  Silva:E7-12A:707210", "707062:E7-Rui Sousa:E7-12A:707210"}, alunos.Select(Function(a) a.PK_Aluno & ":" & a.Nome & ":" & a.Anos & ":" & a.FK_Turma).ToArray())

        Dim linhas = s.ExpAlunos(alunos, 2715)
        ' Every ENES record is fixed-width, 136 characters, whatever data the student has.
        Assert.Equal({136, 136}, linhas.Select(Function(l) l.Length).ToArray())
        ' The document field is a leading space plus the number, padded to 13, followed by "1".
        ' The name's runs of spaces collapse to one before padding to 60. The birth date is
        ' written year, month, day, followed by the sex letter.
        Assert.Equal(" 12345678    1" & "E7-Ana Maria Silva".PadRight(60) & "26980307F" & "C802715E7-Cie" & Space(20) & "7061      " & Space(9) & "A", linhas(0))
        ' A 12-character document fills the 13-character field with no padding. A missing birth
        ' date becomes eight spaces before the sex letter.
        Assert.Equal(" 1234567890AB1" & "E7-Rui Sousa".PadRight(60) & Space(8) & "MC802715E7-Cie" & Space(20) & "7062      " & Space(9) & "N", linhas(1))

        Dim mora = s.ExpAlunosMora(alunos, 2715)
        ' Residence records are fixed at 379 characters.
        Assert.Equal({379, 379}, mora.Select(Function(l) l.Length).ToArray())
        ' The CR/LF inside the address is expected as two spaces, so the address reads with a
        ' double gap before being padded to 40. Parent names are padded to 60 and the other text
        ' fields to 40.
        Assert.Equal(" 12345678127120120" & "E7-Arquivo de Lisboa" & "E7-Pai".PadRight(60) & "E7-Mae".PadRight(60) & "9999" & "E7-Estrangeiro".PadRight(40) &
                     "Rua A  n 5".PadRight(40) & Space(40) & "4000123" & "E7-Porto".PadRight(40) & Space(10) & "912345678".PadRight(40), mora(0))
        ' A student with no residence data still gets the document field and the "1", followed by
        ' 369 spaces.
        Assert.Equal(" 12345678" & "1" & Space(369), mora(1))
    End Sub

    <Fact>
    Public Sub MigrationMovesProfessionsIntoTheMisiTableOnceAndRetiresTheOldTables()
        ' These are the tables the migration is expected to rename with an _unused suffix. The
        ' same list drives both the check and the undo in Finally.
        Dim tabelas = {"D_ProfissaoMISI", "T_CODIGOS_POSTAIS", "D_NacionalidadeMISI", "D_FreguesiasMISI", "D_DistritosMISI", "D_ConcelhosMISI", "D_SituacaoEmpregoMISI", "D_TipoTransporte", "D_SistemaSaude", "D_FormacaoAcademicaMISI", "D_TipoAbonoFamilia", "D_TipoVacina"}
        ' Two professions sit in the old table, and one of them (E7-12) already exists in
        ' Profissao_MISI. The parents of the two students point at the old keys. Student 707071
        ' has two enrolments, which the temporary-table check below counts.
        Database.Exec("INSERT INTO D_ProfissaoMISI (PK_ProfissaoMISI, CodProf, Profissao, Classe_id) VALUES (707011, 'E7-11', 'E7-Torneiro', '7'), (707012, 'E7-12', 'E7-Pedreiro', '7');
            INSERT INTO Profissao_MISI (CodProf, Profissao) VALUES ('E7-12', 'E7-Pedreiro');
            INSERT INTO I_IdentAluno (PK_IdentAluno, Nome, NumeroProcesso, Codigo_Socio_Pai, Codigo_Socio_Mae) VALUES (707071, 'E7-Filho', 7071, 707011, 707012), (707072, 'E7-Filha', 7072, 707012, NULL);
            INSERT INTO M_Matricula (FK_Aluno, DataMatricula) VALUES (707071, '2717-09-01'), (707071, '2718-09-01'), (707072, '2718-09-01')")
        Dim m As New MigradorIdentificacao()
        ' The migration is only exercised on a database that has the recurrent subsystem, so the
        ' test stops here otherwise.
        Assert.True(SubSistema.TemRecorrente)
        Try
            Assert.False(m.JaCorreuMigracao())
            m.Run()

            Assert.True(m.JaCorreuMigracao())
            Dim novas = Database.Query("SELECT PK_ProfissaoMISI, CodProf, Profissao, Classe_id FROM Profissao_MISI WHERE CodProf LIKE 'E7-%' ORDER BY CodProf")
            ' The profession copied from the old table keeps its Classe_id 7. The row already in
            ' Profissao_MISI keeps its empty Classe_id, so an existing row is not overwritten.
            Assert.Equal({"E7-11:E7-Torneiro:7", "E7-12:E7-Pedreiro:"}, novas.Rows.Cast(Of DataRow).Select(Function(r) r(1) & ":" & r(2) & ":" & r(3).ToString()).ToArray())
            Dim pais = Database.Query("SELECT Codigo_Socio_Pai, Codigo_Socio_Mae FROM I_IdentAluno WHERE PK_IdentAluno IN (707071, 707072) ORDER BY PK_IdentAluno")
            ' Both parent columns of 707071 are expected to now hold the new Profissao_MISI keys
            ' of E7-11 and E7-12, not the old D_ProfissaoMISI ids.
            Assert.Equal({novas.Rows(0)(0), novas.Rows(1)(0)}, pais.Rows(0).ItemArray)
            Assert.Equal(novas.Rows(1)(0), pais.Rows(1)(0))
            ' Two rows are expected for the student with two enrolments.
            Assert.Equal(2, Database.Query("SELECT * FROM tmp_I_IdentAluno_rec WHERE PK_IdentAluno = 707071").Rows.Count)
            For Each t In tabelas
                ' The table name is lower-cased before matching, as the renamed tables are looked
                ' up under that form.
                Assert.Equal(1, Database.Query("SHOW TABLES LIKE @p0", t.ToLower() & "_unused").Rows.Count)
            Next

            m.Run() ' the marker table stops a second run
            ' The count stays at 2 after the second Run, so the copy step has not run again.
            Assert.Equal(2, Database.Query("SELECT * FROM Profissao_MISI WHERE CodProf LIKE 'E7-%'").Rows.Count)
        Finally
            ' Other tests of this run use these tables: put them back.
            For Each t In tabelas
                ' Each table is renamed back only if its _unused form exists, so the cleanup also
                ' works when Run failed part way.
                If Database.Query("SHOW TABLES LIKE @p0", t.ToLower() & "_unused").Rows.Count = 1 Then Database.Exec("RENAME TABLE " & t & "_unused TO " & t)
            Next
            ' The temporary tables are dropped so that a later run of the migration test starts
            ' from the same state.
            Database.Exec("DROP TABLE IF EXISTS tmp_D_Escola, tmp_I_IdentAluno_rec, tmp_D_EncarregadoEducacao")
        End Try
    End Sub

    <Fact>
    Public Sub QueryHelpersBuildSqlThatRuns()
        ' One name contains an apostrophe, doubled inside the SQL literal so the insert itself
        ' parses.
        Database.Exec("INSERT INTO I_IdentAluno (PK_IdentAluno, Nome, NumeroProcesso, Nascimento) VALUES (707081, 'E7-d''Avila', 1, '2701-03-07'), (707082, 'E7-Ze', 2, '2701-04-09'), (707083, 'E7-Rui', 3, '2701-03-07')")
        ' The query chains four conditions with AND and OR. BuildIN is called over integers with
        ' an extra string item, over dates and over strings. FazTextoSQL quotes the apostrophe
        ' name, and CDateSQL feeds CONVERT with style 105, the T-SQL day-month-year form.
        Dim texto = "SELECT PK_IdentAluno FROM I_IdentAluno WHERE PK_IdentAluno IN " & UtilService.BuildIN({707081, 707082}, "707083") &
                  " AND Nascimento IN " & UtilService.BuildIN({#3/7/2701#, #5/5/2701#}) & " AND Nome IN " & UtilService.BuildIN({"E7-Rui", "E7-Ze"}) &
                  " OR Nome = '" & New UtilService().FazTextoSQL("E7-d'Avila") & "' OR Nascimento = CONVERT(DATETIME, '" & UtilService.CDateSQL(#4/9/2701#) & "', 105) ORDER BY 1"
        ' 707083 is found only through the extra "707083" item passed to BuildIN, and 707081 only
        ' through the escaped apostrophe name, so all three ids returned shows each helper built
        ' valid SQL.
        Assert.Equal({707081L, 707082L, 707083L}, SQL.Q(BdItem.Ident, texto).Rows.Cast(Of DataRow).Select(Function(r) Convert.ToInt64(r(0))).ToArray())
        ' CDateSQL writes day, month and year with dashes and zero-padding, the layout style 105
        ' expects.
        Assert.Equal("07-03-2701", UtilService.CDateSQL(#3/7/2701#))
        ' Through SqlClient: the server's language (English here) gives month/day/year; MISI answers on its own connection.
        Dim u As New UtilService
        ' Month comes first here, unlike the pt-PT strings elsewhere in this class.
        Assert.Equal("12/25/2026", u.DaFormatoDataCorrecto(#12/25/2026#))
        Assert.Equal(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Misi, u.DaConnectionStringInovarMISI())
        Assert.Equal("dbo", u.DaNomeBaseDados("SubSonicProviderInovarRecorrente"))

        ' Empty lists still give SQL that runs and matches nothing.
        Dim vazio = "SELECT * FROM I_IdentAluno WHERE PK_IdentAluno IN " & UtilService.BuildIN(New Integer() {}) & " OR Nome IN " & UtilService.BuildIN(New String() {}) & " OR Nascimento IN " & UtilService.BuildIN(New Date() {})
        Assert.Equal(0, SQL.Q(BdItem.Ident, vazio).Rows.Count)

        Dim ids = Enumerable.Range(1, 4500).ToList()
        ' Both splitters cut 4500 ids into chunks of at most 2000: 2000, 2000 and the remaining
        ' 500.
        Assert.Equal({2000, 2000, 500}, UtilService.GetSplitList(ids).Select(Function(l) l.Count).ToArray())
        Assert.Equal({2000, 2000, 500}, UtilService.GetSplittedList(ids).Select(Function(l) l.Count).ToArray())
        ' With a chunk size of 3, seven items give 3, 3 and a last chunk of 1.
        Assert.Equal({3, 3, 1}, UtilService.GetSplittedList(ids.Take(7), 3).Select(Function(l) l.Count).ToArray())
    End Sub

    <Fact>
    Public Sub FormattingHelpers()
        Dim u As New UtilService()
        ' Age counts whole years. The same day and month gives 17, and a birthday one day later
        ' gives 16. A birth date after the reference date gives -1.
        Assert.Equal({17, 16, -1}, {u.CalculaIdade(#3/7/2700#, #3/7/2717#), u.CalculaIdade(#3/8/2700#, #3/7/2717#), u.CalculaIdade(#1/1/2718#, #3/7/2717#)})
        ' Words are capitalised except "mil", and 1234 starts with "mil e", with no "Um" before
        ' it.
        Assert.Equal({"Um", "Quinze", "Vinte e Um", "mil e Duzentos e Trinta e Quatro", "Dois mil e Cinco"}, {1, 15, 21, 1234, 2005}.Select(Function(n) u.PorExtenso2(n)).ToArray())
        ' The worked cases: the particle "da" is dropped, leaving first and the other names. With
        ' four names the third is dropped. DaPrimeiroUltimoNome keeps only the first and last.
        Assert.Equal({"E7-Ana Costa Silva", "E7-Ana Maria Silva", "E7-Ana Silva"}, {u.DaNomeReduzido("E7-Ana da Costa Silva"), u.DaNomeReduzido("E7-Ana Maria Costa Silva"), u.DaPrimeiroUltimoNome("E7-Ana Maria Costa Silva")})
        ' Digits past the second decimal are cut, not rounded, so 2.789 becomes 2.78.
        Assert.Equal(2.78, u.F_Truncate(2.789, 2))
        ' Type 5 gives the short form when the flag is True. Type 3 gives "Passaporte". Type 9 has
        ' no name and gives an empty string.
        Assert.Equal({"C. Cid.", "Passaporte", ""}, {UtilService.DaTipoIdentificacao(5, True), UtilService.DaTipoIdentificacao(3, False), UtilService.DaTipoIdentificacao(9, True)})
        ' Each expected result is the value taken down to a multiple of 0.5. So 12.37 becomes 12,
        ' 12.73 becomes 12.5, and exact values such as 12.5 and 7 stay as they are.
        Assert.Equal({12.0, 12.5, 12.5, 7.0}, {u.ArredondaParaValoresFSE(12.37), u.ArredondaParaValoresFSE(12.5), u.ArredondaParaValoresFSE(12.73), u.ArredondaParaValoresFSE(7)})
        Assert.Equal(12.0, u.ArredondaParaValoresFSE(12.123))
        ' The leading digits up to the space are returned as a number. A text that starts with
        ' letters gives 0.
        Assert.Equal({12345678, 0}, {u.ConvertCartaoCidadaoEmBI("12345678 9ZZ4"), u.ConvertCartaoCidadaoEmBI("ZZ1")})
        ' The default date used in the first call is treated as empty and returns the fallback
        ' "-". Any other date is formatted day-first.
        Assert.Equal({"-", "07/03/2717"}, {u.IfDefaultDataReturnVal(#1/1/1900#, "-"), u.IfDefaultDataReturnVal(#3/7/2717#, "-")})
        ' A grade paired with the default date is blanked. IfZeroReturnVal swaps only 0 for the
        ' fallback.
        Assert.Equal({"", "15", "-", "4"}, {u.TrataAvaliacao(15, #1/1/1900#), u.TrataAvaliacao(15, #3/7/2717#), u.IfZeroReturnVal(0, "-"), u.IfZeroReturnVal(4, "-")})
        ' Text that does not parse gives 0 in both converters, not an exception. CInteger accepts
        ' surrounding spaces but not the trailing letter.
        Assert.Equal({2.5, 0}, {u.CDouble("2,5"), u.CDouble("x")})
        Assert.Equal({7, 0}, {u.CInteger(" 7 "), u.CInteger("7x")})
        ' DBNull gives the default passed in. A boxed Long is converted to the default's type.
        Assert.Equal({3, 5}, {u.TryGetValue(DBNull.Value, 3), u.TryGetValue(CObj(5L), 0)})
        ' The quote characters are cut out of the literal and rejoined as char() calls with +, so
        ' the result is meant to sit inside an outer quoted SQL string.
        Assert.Equal("' + char(39) + 'a' + char(34) + '", u.FazTextoSQL("'a"""))
        ' FazTexto does the same as FazTextoSQL but with chr(), and in the cases shown it leaves
        ' the double quote alone.
        Assert.Equal("' + chr(39) + 'b", u.FazTexto("'b"))
        ' A CR/LF pair becomes two concatenated character codes in both helpers.
        Assert.Equal({"a' + char(13) + char(10) + 'b", "a' + chr(13) + chr(10) + 'b"}, {u.FazTextoSQL("a" & vbCrLf & "b"), u.FazTexto("a" & vbCrLf & "b")})

        Dim hora = "9.5"
        ' EHora takes its argument ByRef: besides returning True, it rewrites "9.5" to the
        ' normalised "09:05" checked next.
        Assert.True(UtilService.EHora(hora))
        Assert.Equal("09:05", hora)
        ' An hour of 25 and non-numeric text both fall back to "00:00" instead of failing.
        Assert.Equal({"09:05", "00:00", "00:00"}, {UtilService.ListarHora("9.5"), UtilService.ListarHora("25:00"), UtilService.ListarHora("ab")})

        Dim png As Byte()
        ' A 3x2 bitmap is saved as PNG into memory to get real image bytes for the round trip.
        Using bmp As New System.Drawing.Bitmap(3, 2), ms As New IO.MemoryStream()
            bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            png = ms.ToArray()
        End Using
        Dim img = u.ConvertByteArrayToImage(png)
        Assert.Equal({3, 2}, {img.Width, img.Height})
        ' Bytes that are not an image give Nothing, not an exception.
        Assert.Null(u.ConvertByteArrayToImage({1, 2, 3}))
        ' The stream handed back holds exactly the input bytes.
        Assert.Equal(png, DirectCast(u.ByteArrayToStream(png), IO.MemoryStream).ToArray())
    End Sub
End Class
