Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>J55 to J63: module grading, class results, syntheses, student statute, subject checks and recovery exams.</summary>
<Collection("db")>
Public Class AvaliacoesTests
    ''' <summary>
    ''' Shared by every test in the class and raised once per NovaTurma call, so each scenario gets
    ''' its own subject name, course number, class name and process numbers. xUnit does not run
    ''' tests of the same collection in parallel, so no other test in the "db" collection calls
    ''' NovaTurma at the same time.
    ''' </summary>
    Private Shared seq As Integer = 0

    ''' <summary>
    ''' Runs an insert through Database.Exec and converts its result with CInt. Every caller uses
    ''' that value as the new row's key in later inserts and lookups.
    ''' </summary>
    Private Shared Function Id(sql As String, ParamArray v() As Object) As Integer
        Return CInt(Database.Exec(sql, v))
    End Function

    ''' <summary>
    ''' Returns the raw first cell of the first row. A NULL comes back as DBNull.Value and a
    ''' COUNT(*) comes back as a Long, which is why the asserts compare with DBNull.Value and 1L. An
    ''' empty result makes Rows(0) throw instead of returning Nothing.
    ''' </summary>
    Private Shared Function Valor(sql As String, ParamArray v() As Object) As Object
        Return Database.Query(sql, v).Rows(0)(0)
    End Function

    ''' <summary>One class with one subject offering; student i has situation sits(i) and plan module grades notas(i).</summary>
    Private Class Cenario
        ''' <summary>
        ''' Used as the subject's full name and copied into each plan record's NomeDisciplina. The
        ''' services are expected to return it as the display name, sometimes with a group suffix
        ''' added.
        ''' </summary>
        Public Nome As String
        ''' <summary>
        ''' All of these hold inserted keys except Curso, which is 505000 + seq (the third scenario
        ''' gets 505003). Curso is also written as the class's NumeroOfertaCurso.
        ''' </summary>
        Public Disc, Matriz, Curso, Turma, OC, OT As Integer
        ''' <summary>
        ''' These lists run in parallel by student position i. HabDisc gets an entry only for
        ''' students that have a notas array, so HabDisc(i) matches Alunos(i) only for the first
        ''' notas.Length students.
        ''' </summary>
        Public Alunos, Processos, Matriculas, Linhas, HabDisc As New List(Of Integer)
    End Class

    Private Shared Function NovaTurma(ano As Integer, grupo As Object, sits As Integer(), ParamArray notas As Integer()()) As Cenario
        ' Situations 6 and 7 must exist before the enrolment lines refer to them. INSERT IGNORE
        ' leaves any row already stored unchanged, so the abbreviation may not be the one written
        ' here.
        Database.Exec("INSERT IGNORE INTO D_SituacaoMatricula (PK_SituacaoMatricula, Abreviatura) VALUES (6,'V5-6'),(7,'V5-7')")
        seq += 1
        ' The name and course number both come from the raised seq, so two scenarios in one test
        ' never share a subject or a course.
        Dim c As New Cenario With {.Nome = "V5-Disciplina " & seq, .Curso = 505000 + seq}
        c.Disc = Id("INSERT INTO C_Disciplina (NomeExtenso) VALUES (@p0)", c.Nome)
        ' A grupo of Nothing is stored as NULL in the option-group column. The matrix row's Ordem
        ' of 3 is what J56 later reads back as the evaluation's Ordem.
        c.Matriz = Id("INSERT INTO C_MatrizCurricular (FK_Disciplina, FK_GrupoOpcaoDisciplinar, FK_Curso, FK_ComponenteFormacao, Ordem) VALUES (@p0,@p1,@p2,1,3)", c.Disc, grupo, c.Curso)
        ' Each test passes its own school year, so queries by year only see that test's rows.
        c.Turma = Id("INSERT INTO M_Turma (AnoLectivo, Designacao, FK_Ano, NumeroOfertaCurso) VALUES (@p0,@p1,14,@p2)", ano, "V5-T" & seq, c.Curso)
        ' One curricular offering and one shift numbered 1 carry every enrolment line of the
        ' scenario.
        c.OC = Id("INSERT INTO M_OfertaCurricular (FK_Turma, FK_MatrizCurricular, FK_Escola) VALUES (@p0,@p1,501)", c.Turma, c.Matriz)
        c.OT = Id("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0,1)", c.OC)
        For i = 0 To sits.Length - 1
            ' Process numbers follow 505000 + seq * 10 + i; for example, seq 4 with student index
            ' 2 gives 505042.
            Dim processo = 505000 + seq * 10 + i
            c.Processos.Add(processo)
            ' ChrW(65 + i) names the students A, B, C and so on. The fixed birth date is what J57
            ' feeds to CalculaIdade.
            c.Alunos.Add(Id("INSERT INTO I_IdentAluno (Nome, NumeroProcesso, Nascimento, FK_Escola) VALUES (@p0,@p1,@p2,501)", "V5-Aluno " & ChrW(65 + i) & seq, processo, New Date(2000, 1, 1)))
            ' NumeroOrdemTurma is i + 1, and several tests sort results on it to restore creation
            ' order.
            c.Matriculas.Add(Id("INSERT INTO M_Matricula (FK_Aluno, NumeroOrdemTurma) VALUES (@p0,@p1)", c.Alunos(i), i + 1))
            ' Each student's line takes its situation from sits(i), so sits.Length decides how
            ' many students are created.
            c.Linhas.Add(Id("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula) VALUES (@p0,@p1,@p2)", c.Matriculas(i), c.OT, sits(i)))
            ' Students beyond the last notas array get an enrolment but no qualification plan. J56
            ' and J55 rely on this to test students without a plan.
            If i >= notas.Length Then Continue For
            Dim hab = Id("INSERT INTO M_HabilitacoesRecorrente (FK_Aluno, FK_Curso) VALUES (@p0,@p1)", c.Alunos(i), c.Curso)
            ' If(grupo, 0) turns a Nothing group into 0 in the plan record, while the matrix row
            ' keeps NULL.
            c.HabDisc.Add(Id("INSERT INTO M_HabilitacoesRecorrenteDisciplinas (FK_HabilitacoesRecorrente, FK_Disciplina, FK_GrupoOpcaoDisciplina, FK_Componente, NomeDisciplina) VALUES (@p0,@p1,@p2,1,@p3)", hab, c.Disc, If(grupo, 0), c.Nome))
            ' A row is inserted for every module even when its grade is 0, so a module graded 0
            ' still exists in the history. Module k+1 gets a grade date k days after module 1's.
            For k = 0 To notas(i).Length - 1
                Database.Exec("INSERT INTO M_HabilitacoesRecorrenteDisciplinasModulos (FK_HabilitacoesRecorrenteDisciplinas, FK_Modulo, Nota, DataNota) VALUES (@p0,@p1,@p2,@p3)", c.HabDisc(i), k + 1, notas(i)(k), New Date(2025, 1, 10 + k))
            Next
        Next
        Return c
    End Function

    ''' <summary>Situations 6 and 7 are shared with other areas, which may have stored them first.</summary>
    Private Shared Function Abrev(situacao As Integer) As String
        ' TryCast turns a NULL abbreviation into Nothing instead of throwing.
        Return TryCast(Valor("SELECT Abreviatura FROM D_SituacaoMatricula WHERE PK_SituacaoMatricula=@p0", situacao), String)
    End Function

    Private Shared Function Modulos(habDisc As Integer) As Integer()
        ' Ordering by FK_Modulo makes array index j hold module j + 1, which matches the order of
        ' the notas arrays passed to NovaTurma.
        Return Database.Query("SELECT Nota FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas=@p0 ORDER BY FK_Modulo", habDisc).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
    End Function

    Private Shared Function Final(habDisc As Integer) As Object
        ' Returned as Object so the tests can tell a stored integer apart from DBNull.Value when
        ' no final mark was set.
        Return Valor("SELECT ClassificacaoFinal FROM M_HabilitacoesRecorrenteDisciplinas WHERE PK_HabilitacoesRecorrenteDisciplinas=@p0", habDisc)
    End Function

    <Fact>
    Public Sub J55_GradesTheShiftInOneModuleAndSetsTheFinalMark()
        ' Three students with situations 6, 7 and 1. The first two have plans with module grades
        ' {0, 11} and {0, 0}; the third has no plan.
        Dim c = NovaTurma(2501, Nothing, {6, 7, 1}, {0, 11}, {0, 0}, {0, 0})
        ' The first student already has an enrolment-module grade of 8 for module 1, which the
        ' register is expected to report as Nota.
        Database.Exec("INSERT INTO M_LinhaMatriculaModulo (FK_LinhaMatricula, FK_Modulo, Nota) VALUES (@p0,1,8)", c.Linhas(0))
        Database.Exec("INSERT INTO C_DistribuicaoCurricular (FK_MatrizCurricular, Ano) VALUES (@p0,1),(@p0,2)", c.Matriz)
        Dim svc As New AvaliacaoServiceNew()

        ' A subject with two distribution rows: modules 1-3 in the 10th year (14), 4-6 in the 11th; a global class grades both blocks.
        Assert.Equal({1, 2, 3}, svc.DaModulosAvaliarNaTurmaDisciplina(c.Turma, c.OT))
        ' Asking for year 15 instead of the class year returns the second distribution block.
        Assert.Equal({4, 5, 6}, New TurmaService().DaListaModulosParaAnoMatricula(c.Disc, 0, c.Curso, 15))
        Database.Exec("UPDATE M_Turma SET Global = 1 WHERE PK_Turma = @p0", c.Turma)
        Assert.Equal({1, 2, 3, 4, 5, 6}, svc.DaModulosAvaliarNaTurmaDisciplina(c.Turma, c.OT))

        ' Module 1 is requested. Sorting on NumeroOrdem restores the students' creation order.
        Dim lista = svc.DaRegistoParaAvaliacao(c.OT, 1).OrderBy(Function(x) x.NumeroOrdem).ToList()

        ' The third student, with situation 1 and no plan record, is expected to be left out.
        Assert.Equal(c.Alunos.Take(2), lista.Select(Function(x) x.IDAluno))
        Assert.Equal({8, 0}, lista.Select(Function(x) x.Nota))
        ' No row was inserted for the second student, so this count shows that building the
        ' register creates the missing enrolment-module row.
        Assert.Equal(1L, Valor("SELECT COUNT(*) FROM M_LinhaMatriculaModulo WHERE FK_LinhaMatricula=@p0 AND FK_Modulo=1", c.Linhas(1)))
        ' Both grades carry a real date. J55_PlanGradeOnlyRises covers the sentinel date.
        lista(0).Nota = 14 : lista(0).DataNota = New Date(2025, 6, 2)
        lista(1).Nota = 9 : lista(1).DataNota = New Date(2025, 6, 2)
        svc.GuardaAvaliacoes(lista, "V5-prof")

        ' 14 goes into the plan and (14 + 11) / 2 = 12,5 rounds up to 13; 9 stays out of the plan, so no final mark.
        Assert.Equal({14, 11}, Modulos(c.HabDisc(0)))
        Assert.Equal(13, Final(c.HabDisc(0)))
        ' The second student's plan is unchanged and keeps no final mark, yet the 9 is still
        ' written to the enrolment-module row.
        Assert.Equal({0, 0}, Modulos(c.HabDisc(1)))
        Assert.Equal(DBNull.Value, Final(c.HabDisc(1)))
        Assert.Equal(9, Valor("SELECT Nota FROM M_LinhaMatriculaModulo WHERE FK_LinhaMatricula=@p0 AND FK_Modulo=1", c.Linhas(1)))
    End Sub

    <Fact>
    Public Sub J56_ClassResultsListEachStudentWithModulesAndSituation()
        ' Situations 6, 7 and 6. Plans hold {12, 0} and {10, 14}, and the third student has none.
        Dim c = NovaTurma(2502, Nothing, {6, 7, 6}, {12, 0}, {10, 14})
        ' The final mark is set directly so the listing has a ClassificacaoFinal to read for the
        ' second student.
        Database.Exec("UPDATE M_HabilitacoesRecorrenteDisciplinas SET ClassificacaoFinal=12 WHERE PK_HabilitacoesRecorrenteDisciplinas=@p0", c.HabDisc(1))

        Dim alunos = New AvaliacaoDTService().LoadTurmaData(c.Turma)

        ' Students are expected back in process-number order, which here is creation order.
        Assert.Equal(c.Processos, alunos.Select(Function(a) a.Processo))
        Dim a0 = alunos(0).Avaliacoes.Single(), a1 = alunos(1).Avaliacoes.Single()
        ' A grade of 0 is expected as an empty string, and module dates as day/month/year text.
        ' Situations are compared through Abrev because the stored abbreviation may differ from
        ' the one NovaTurma tried to insert.
        Assert.Equal({c.Nome, "12", "", "10/01/2025", Abrev(6)}, {a0.Disciplina, a0.M1, a0.M2, a0.M1Data, a0.Situacao})
        Assert.Equal({"10", "14", "12", Abrev(7)}, {a1.M1, a1.M2, a1.Final, a1.Situacao})
        ' This 3 is the Ordem of the matrix row written by NovaTurma.
        Assert.Equal(3, a1.Ordem)
        ' The third student has no prior results: listed with no subjects.
        Assert.Empty(alunos(2).Avaliacoes)
    End Sub

    <Fact>
    Public Sub J57_SynthesesPerEnrolmentLine()
        ' A group of 0 rather than Nothing, so the matrix row also stores 0.
        Dim c = NovaTurma(2503, 0, {6, 7}, {12, 14})
        Dim svc As New SintesesServiceNew()

        ' Sorting on NumeroOrdem restores creation order before comparing with c.Linhas.
        Dim alunos = svc.DaAlunosMatriculadosParaSinceses(c.OT).OrderBy(Function(x) x.NumeroOrdem).ToList()
        Assert.Equal(c.Linhas, alunos.Select(Function(a) a.IDLinhaMatricula))
        Assert.Equal({Abrev(6), Abrev(7)}, alunos.Select(Function(a) a.Situacao))
        Assert.Equal(c.OC, alunos(0).IDOfertaCurricular)
        ' The expected age is computed with the same service and the current date, so the assert
        ' does not go stale over time.
        Assert.Equal(New UtilService().CalculaIdade(New Date(2000, 1, 1), Now.Date), alunos(1).Idade)

        ' Term 2 is stored. The second call uses term 4, which is not among the keys 1 to 3
        ' returned below, and its text is expected to be dropped.
        svc.GuardaSintese(c.Linhas(0), "V5-Bom trabalho", 2)
        svc.GuardaSintese(c.Linhas(0), "V5-ignorada", 4)
        Dim sinteses = svc.DaListaSintesesAluno(c.Linhas(0))
        Assert.Equal({1, 2, 3}, sinteses.Keys)
        Assert.Equal("V5-Bom trabalho", sinteses(2))
        Assert.True(String.IsNullOrEmpty(sinteses(1)) AndAlso String.IsNullOrEmpty(sinteses(3)))

        Dim disc = svc.DaDisciplinasMatriculadas(c.Matriculas(1))
        ' The ID column joins the enrolment line, subject, curricular offering and shift with "#".
        ' The Value text is trimmed before comparing because it may carry padding.
        Assert.Equal(String.Join("#", c.Linhas(1), c.Disc, c.OC, c.OT), disc.Rows(0)("ID"))
        Assert.Equal(c.Nome, CStr(disc.Rows(0)("Value")).Trim())

        ' Two distribution rows in a 10th-year class: term index 0 is module 1, index 1 module 2; no record gives 0.
        Database.Exec("INSERT INTO C_DistribuicaoCurricular (FK_MatrizCurricular, Ano) VALUES (@p0,1),(@p0,2)", c.Matriz)
        Assert.Equal({12, 14, 0}, {svc.DaNotaDisciplinaDoAluno(c.OT, c.Alunos(0), c.Turma, 0), svc.DaNotaDisciplinaDoAluno(c.OT, c.Alunos(0), c.Turma, 1), svc.DaNotaDisciplinaDoAluno(c.OT, c.Alunos(1), c.Turma, 1)})
    End Sub

    <Fact>
    Public Sub J58_StudentStatuteMeasuresAndRecoveryTests()
        ' One student with situation 6 and no plan; only the matrix row matters here.
        Dim c = NovaTurma(2504, Nothing, {6})
        ' A second matrix row for the same subject and course lets the subject filter be checked.
        Dim outra = Id("INSERT INTO C_MatrizCurricular (FK_Disciplina, FK_Curso) VALUES (@p0,@p1)", c.Disc, c.Curso)
        Dim m = c.Matriculas(0)
        Dim svc As New EstatutoAlunoService()

        ' The date strings are day-month-year. The last two numbers are the justified and
        ' unjustified absence counts, as the sums below show.
        svc.GravaEstatutoAlunoMedidasCorrectivas(New List(Of DTOEstatoAlunoMedidasCorr) From {
            New DTOEstatoAlunoMedidasCorr(0, m, "20-03-2025", c.Matriz, 0, "", "V5-Plano", "Satisfaz", 2, 3),
            New DTOEstatoAlunoMedidasCorr(0, m, "10-02-2025", outra, 0, "", "V5-Tarefa", "Bom", 1, 4)})
        svc.GravaEstatutoAlunoProvasRecuperacao(New List(Of DTOEstatutoAlunoProvaRecup) From {
            New DTOEstatutoAlunoProvaRecup(0, m, "21-03-2025", c.Matriz, 0, "", "V5-Prova", "Aprovado", 5, 1)})

        Dim medidas = svc.DaListaEstatutoAlunoMedidasCorrectDisciplina(m, 0)
        ' A subject filter of 0 lists every measure of the enrolment, earlier date first.
        Assert.Equal({"V5-Tarefa", "V5-Plano"}, medidas.Select(Function(x) x.Descricao_Modalidade))
        Assert.Equal(New Date(2025, 3, 20), CDate(medidas(1).Data_Medida))
        Assert.Equal(c.Nome, medidas(1).NomeDisciplina)
        ' A matrix filter keeps only the measure saved for that matrix row.
        Assert.Equal({"V5-Plano"}, svc.DaListaEstatutoAlunoMedidasCorrectDisciplina(m, c.Matriz).Select(Function(x) x.Descricao_Modalidade))
        Dim provas = svc.DaListaEstatutoAlunoProvasRecupDisciplina(m, c.Matriz)
        ' The recovery test's absence counts come back in the same justified-then-unjustified
        ' order they were given.
        Assert.Equal({5, 1}, {provas.Single().Faltas_Justificadas, provas.Single().Faltas_Injustificadas})
        ' Totals add the measure and the recovery test of the same matrix row: unjustified 3 + 1
        ' and justified 2 + 5.
        Assert.Equal(3 + 1, svc.DaTotalFaltasRecuperaInjustificadas(m, c.Matriz, 0, 0, True))
        Assert.Equal(2 + 5, svc.DaTotalFaltasRecuperaJustificadas(m, c.Matriz, 0, 0, True))

        ' medidas(1) is the measure on c.Matriz. Deleting it and the recovery test leaves only the
        ' measure on the other matrix row.
        svc.ApagaEstatutoAlunoMedidasCorrectivas(medidas(1).PK_EstatutoAlunoMedidasCorrectivas)
        svc.ApagaEstatutoAlunoProvasRecuperacao(provas(0).PK_EstatutoAlunoProvaRecuperacao)
        Assert.Equal(0, svc.DaTotalFaltasRecuperaInjustificadas(m, c.Matriz, 0, 0, True))
        Assert.Single(svc.DaListaEstatutoAlunoMedidasCorrectDisciplina(m, 0))
    End Sub

    <Fact>
    Public Sub J58_TotalsOverTheWholeCourseAddTheOtherYearsEnrolments()
        Dim c = NovaTurma(2505, Nothing, {6})
        ' The second scenario supplies a later class, which is then rewired to share the first
        ' scenario's course offer and student.
        Dim seguinte = NovaTurma(2506, Nothing, {6})
        ' The same student in a later class of the same course offer.
        Database.Exec("UPDATE M_Turma SET NumeroOfertaCurso=@p0 WHERE PK_Turma=@p1", c.Curso, seguinte.Turma)
        ' The later enrolment is moved to the first scenario's student.
        Database.Exec("UPDATE M_Matricula SET FK_Aluno=@p0 WHERE PK_Matricula=@p1", c.Alunos(0), seguinte.Matriculas(0))
        For Each mat In {c.Matriculas(0), seguinte.Matriculas(0)}
            ' Both enrolments get 2 justified absences and a NULL unjustified count on the same
            ' matrix row.
            Database.Exec("INSERT INTO M_EstatutoAlunoMedidasCorrectivas (FK_Matricula, FK_MatrizCurricular, FaltasJustificadasRecupera, FaltasInJustificadasRecupera) VALUES (@p0,@p1,2,NULL)", mat, c.Matriz)
        Next
        Dim svc As New EstatutoAlunoService()

        ' With True only the given enrolment counts, giving 2. With False the same student's
        ' enrolment in the other class of the offer is added, giving 2 + 2 = 4.
        Assert.Equal(2, svc.DaTotalFaltasRecuperaJustificadas(c.Matriculas(0), c.Matriz, seguinte.Turma, c.Alunos(0), True))
        Assert.Equal(4, svc.DaTotalFaltasRecuperaJustificadas(c.Matriculas(0), c.Matriz, seguinte.Turma, c.Alunos(0), False))
        ' NULL unjustified counts add up to 0 rather than failing.
        Assert.Equal(0, svc.DaTotalFaltasRecuperaInjustificadas(c.Matriculas(0), c.Matriz, seguinte.Turma, c.Alunos(0), False))
        ' 0 is not a wildcard for the subject here.
        Assert.Equal(0, svc.DaTotalFaltasRecuperaJustificadas(c.Matriculas(0), 0, 0, 0, True))
    End Sub

    <Fact>
    Public Sub J59_SubjectStatusChecksPerEnrolmentLine()
        ' Situations 6, 7 and 3. Plans hold {12, 0}, {10, 14} and {11, 13}.
        Dim c = NovaTurma(2507, Nothing, {6, 7, 3}, {12, 0, 11}, {10, 14, 13})
        ' Module 2 of the first student's history gets situation 7, which VerificaAlunoNP reads
        ' for term 2.
        Database.Exec("UPDATE M_HabilitacoesRecorrenteDisciplinasModulos SET FK_Situacao=7 WHERE FK_HabilitacoesRecorrenteDisciplinas=@p0 AND FK_Modulo=2", c.HabDisc(0))
        Dim svc As New ProfessorService()

        ' The first student has a 0 in module 2 and is expected not to have concluded; the second
        ' has two positive grades and is expected to have.
        Assert.Equal({False, True}, {svc.VerificaSeAlunoConcluiuDisciplina(c.Linhas(0)), svc.VerificaSeAlunoConcluiuDisciplina(c.Linhas(1))})
        ' The third student also has two positive grades but situation 3, and is expected not to
        ' count as concluded.
        Assert.False(svc.VerificaSeAlunoConcluiuDisciplina(c.Linhas(2)))
        ' Among these three lines, only the one with situation 3 is expected to give True.
        Assert.Equal({False, False, True}, c.Linhas.Select(Function(l) svc.VerificaEFAMTRMT(l)))
        ' Term 2 reads module 2 of the history; term 1 has no situation there, so the line's own situation decides.
        Assert.Equal({False, True}, {svc.VerificaAlunoNP(c.Linhas(0), 1), svc.VerificaAlunoNP(c.Linhas(0), 2)})
        Assert.Equal({True, False}, {svc.VerificaAlunoNP(c.Linhas(1), 1), svc.VerificaAlunoNP(c.Linhas(2), 1)})
    End Sub

    ''' <summary>
    ''' Periods are created inactive unless activo is passed.
    ''' </summary>
    Private Shared Function NovaEpoca(ano As Integer, nome As String, Optional activo As Boolean = False) As Integer
        Return Id("INSERT INTO M_EpocaRecuperacao (Ano, NomeEpoca, Activo, FK_Escola) VALUES (@p0,@p1,@p2,501)", ano, nome, activo)
    End Function

    ''' <summary>
    ''' Every exam gets the same written date, 09:00 and room V5-S1. The module code is a string of
    ''' module digits such as "123".
    ''' </summary>
    Private Shared Function NovoExame(epoca As Integer, disc As Integer, grupo As Integer, modulos As String, Optional oral As Boolean = False) As Integer
        Return Id("INSERT INTO M_ExameRecuperacao (FK_EpocaRecuperacao, FK_Disciplina, FK_GrupoOpcaoDisciplinar, IDsModulos, SujeitoExameOral, DataExEscrito, HoraExEscrito, SalaExEscrito) VALUES (@p0,@p1,@p2,@p3,@p4,@p5,'09:00','V5-S1')", epoca, disc, grupo, modulos, oral, New Date(2025, 7, 1))
    End Function

    <Fact>
    Public Sub J60_RecoveryPeriodsOfAYearAndTheActiveOne()
        Dim svc As New EpocasRecuperacaoService()
        ' The DTO's second and third arguments are read back as EpocaActiva and EpocaBloqueada.
        svc.GravaEpocaActiva(2508, New DTOEpocaRecuperacao("V5-1a", True, False))
        svc.GravaEpocaActiva(2508, New DTOEpocaRecuperacao("V5-2a", False, True))

        Dim epocas = svc.CarregaEpocasAnoLectivo(2508).OrderBy(Function(e) e.NomeEpoca).ToList()
        Assert.Equal({"V5-1a", "V5-2a"}, epocas.Select(Function(e) e.NomeEpoca))
        Assert.Equal({True, False}, epocas.Select(Function(e) e.EpocaActiva))
        Assert.Equal({False, True}, epocas.Select(Function(e) e.EpocaBloqueada))
        Assert.Equal("V5-1a", svc.CarregaEpocaActiva().NomeEpoca)
        ' The stored AnoLectivo is the year and the next one joined by "/", so 2508 gives
        ' "2508/2509".
        Assert.Equal("2508/2509", Valor("SELECT AnoLectivo FROM M_EpocaRecuperacao WHERE Ano=2508 AND NomeEpoca='V5-1a'"))

        ' Saving another period as active clears the first one and updates the existing row.
        svc.GravaEpocaActiva(2508, New DTOEpocaRecuperacao("V5-2a", True, False))
        Assert.Equal("V5-2a", svc.CarregaEpocaActiva().NomeEpoca)
        ' The second save of V5-2a updates its row instead of adding one.
        Assert.Equal(2L, Valor("SELECT COUNT(*) FROM M_EpocaRecuperacao WHERE Ano=2508"))
        Assert.Equal({False, True}, svc.CarregaEpocasAnoLectivo(2508).OrderBy(Function(e) e.NomeEpoca).Select(Function(e) e.EpocaActiva))

        ' An empty string is returned both when the deletion succeeds and when no period has that
        ' name.
        Assert.Equal("", svc.ApagaEpoca("V5-1a", 2508))
        Assert.Equal({"V5-2a"}, svc.CarregaEpocasAnoLectivo(2508).Select(Function(e) e.NomeEpoca))
        Assert.Equal("", svc.ApagaEpoca("V5-nenhuma", 2508))
    End Sub

    <Fact>
    Public Sub J60_PeriodWithExamsIsKeptAndItsTeacherMayPostGradesWhenConfigured()
        ' An empty situation array creates the class and subject without students.
        Dim c = NovaTurma(2509, Nothing, {})
        Dim svc As New EpocasRecuperacaoService()
        svc.GravaEpocaActiva(2509, New DTOEpocaRecuperacao("V5-Activa", True, False))
        ' GravaEpocaActiva does not return the key, so it is read back. Only one period exists for
        ' this year.
        Dim epoca = CInt(Valor("SELECT PK_EpocaRecuperacao FROM M_EpocaRecuperacao WHERE Ano=2509"))
        Dim exame = NovoExame(epoca, c.Disc, 0, "1")
        Dim prof = Id("INSERT INTO D_Professor (Nome, FK_Escola) VALUES ('V5-Prof',509)")
        Database.Exec("INSERT INTO P_ProfessorExameRecuperacao (FK_ExameRecuperacao, FK_Professor) VALUES (@p0,@p1)", exame, prof)
        ' The configuration row for school 1 is added only when missing, through the DUAL guard,
        ' so the updates below always have a row to change.
        Database.Exec("INSERT INTO D_Configuracao (FK_Escola) SELECT 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM D_Configuracao WHERE FK_Escola=1)")

        ' The returned message is in Portuguese; it says the period cannot be deleted because
        ' exams exist.
        Assert.Equal("Não pode apagar a época pois existem exames.", svc.ApagaEpoca("V5-Activa", 2509))
        Database.Exec("UPDATE D_Configuracao SET DocenteLancaNotasExames=1 WHERE FK_Escola=1")
        ' prof + 1 stands for a professor with no exam assignment.
        Assert.Equal({True, False}, {svc.VerificaSeEDocenteDeExames(prof), svc.VerificaSeEDocenteDeExames(prof + 1)})
        Database.Exec("UPDATE D_Configuracao SET DocenteLancaNotasExames=0 WHERE FK_Escola=1")
        Assert.False(svc.VerificaSeEDocenteDeExames(prof))
    End Sub

    <Fact>
    Public Sub J61_RecoveryExamCalendar()
        Dim c = NovaTurma(2510, Nothing, {6, 6})
        Dim epoca = NovaEpoca(2510, "V5-Cal")
        ' Groups 43, 0 and 21 are expected below to show as "(Esp. 12)", no suffix and "(Geral
        ' 10/11)". Only the group-43 exam has an oral part.
        Dim esp12 = NovoExame(epoca, c.Disc, 43, "123", True)
        Dim geral = NovoExame(epoca, c.Disc, 0, "4")
        ' This exam gets no enrolments and is the one ApagaExamesSemInscricoes should remove.
        Dim vazio = NovoExame(epoca, c.Disc, 21, "5")
        Dim p1 = Id("INSERT INTO D_Professor (Nome, FK_Escola) VALUES ('V5-P1',510)")
        Dim p2 = Id("INSERT INTO D_Professor (Nome, FK_Escola) VALUES ('V5-P2',510)")
        Database.Exec("INSERT INTO P_ProfessorExameRecuperacao (FK_ExameRecuperacao, FK_Professor) VALUES (@p0,@p1)", esp12, p1)
        Dim salaA = Id("INSERT INTO D_SalaParaExame (Designacao, Lutacao) VALUES ('V5-A',20)")
        Dim salaB = Id("INSERT INTO D_SalaParaExame (Designacao, Lutacao) VALUES ('V5-B',30)")
        ' Only room A is tied to the group-43 exam at first. GuardaSalasNoExame later replaces
        ' that set.
        Database.Exec("INSERT INTO M_SalaNoExame (FK_ExameRecuperacao, FK_SalaParaExame, Lutacao, Ordem) VALUES (@p0,@p1,20,1)", esp12, salaA)
        For Each a In c.Alunos
            Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao) VALUES (@p0,@p1)", a, esp12)
        Next
        Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao) VALUES (@p0,@p1)", c.Alunos(0), geral)
        Dim svc As New CalendarioERecuperacaoService()

        ' Sorting on Modulo ("123", "4", "5") gives the display order checked on the next line.
        Dim exames = svc.CarregaExamesDaEpoca("V5-Cal", 2510).OrderBy(Function(e) e.Modulo).ToList()
        Assert.Equal({c.Nome & " (Esp. 12)", c.Nome, c.Nome & " (Geral 10/11)"}, exames.Select(Function(e) e.Disciplina))
        Dim e12 = exames(0)
        ' Room names are joined with "; ", trailing separator included. An exam with no oral time
        ' gives an empty HoraExOral.
        Assert.Equal({"V5-A; ", "09:00", ""}, {e12.SalaExEscrito, e12.HoraExEscrito, e12.HoraExOral})
        Assert.Equal({"V5-P1"}, e12.ListaProfessores.Select(Function(p) p.Nome))
        Assert.True(e12.SujeitoExameOral)
        Assert.Equal(c.Alunos, svc.CarregaAlunosDoExame(e12.Disciplina, e12, "V5-Cal", 2510).Select(Function(a) a.Pk_IdentAluno).OrderBy(Function(x) x))
        Assert.Empty(svc.CarregaAlunosDoExame(exames(2).Disciplina, exames(2), "V5-Cal", 2510))
        Assert.Empty(svc.CarregaExamesDaEpoca("V5-Nenhuma", 2510))

        e12.HoraExEscrito = "14:30"
        e12.DataExOral = New Date(2025, 7, 8)
        ' The sentinel date for "no date" is expected to be stored as NULL.
        e12.DataExEscrito = New Date(1900, 1, 1)
        ' The professor list is replaced with one loaded through the DAL collection, holding only
        ' p2.
        e12.ListaProfessores = New InovarRecorrenteDAL.DALIDENT.ProfessorCollection().Where("PK_Professor", p2).Load().GetList()
        svc.GuardaAlteracoesExame(e12.Disciplina, e12, "V5-Cal", 2510)
        Dim linha = Database.Query("SELECT HoraExEscrito, DataExEscrito, DataExOral FROM M_ExameRecuperacao WHERE PK_ExameRecuperacao=@p0", esp12).Rows(0)
        Assert.Equal({"14:30", DBNull.Value, New Date(2025, 7, 8)}, linha.ItemArray)
        ' Saving replaces the exam's professor assignment, so p1 is gone and p2 remains.
        Assert.Equal(p2, Valor("SELECT FK_Professor FROM P_ProfessorExameRecuperacao WHERE FK_ExameRecuperacao=@p0", esp12))

        ' DTOSala takes name, capacity and order. The rows are expected sorted by order, so room B
        ' comes first with 25, then room A with 18.
        Dim salas = New List(Of DTOSala) From {New DTOSala("V5-A", 18, 2), New DTOSala("V5-B", 25, 1)}
        Call New GestaoSalasService().GuardaSalasNoExame(New DTOExamesRecuperacaoDisciplina("123", Nothing, "", "", "", Nothing, Nothing, "", "", True, salas), New DTOEpocaRecuperacao("V5-Cal", False, False), 2510, e12.Disciplina)
        Dim sne = Database.Query("SELECT FK_SalaParaExame, Lutacao, Ordem FROM M_SalaNoExame WHERE FK_ExameRecuperacao=@p0 ORDER BY Ordem", esp12)
        Assert.Equal({salaB, 25, 1, salaA, 18, 2}, sne.Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(v) CInt(v))))

        ' The new code is returned and stored in IDsModulos.
        Assert.Equal("456", svc.AlteraCodigoExame(e12, "V5-Cal", 2510, "456"))
        Assert.Equal("456", Valor("SELECT IDsModulos FROM M_ExameRecuperacao WHERE PK_ExameRecuperacao=@p0", esp12))
        ' The same e12 with another code now gives an empty string.
        Assert.Equal("", svc.AlteraCodigoExame(e12, "V5-Cal", 2510, "789"))
        ' An unknown season finds nothing and changes nothing.
        Assert.Empty(svc.CarregaAlunosDoExame(e12.Disciplina, e12, "V5-Nenhuma", 2510))
        Assert.Equal("", svc.AlteraCodigoExame(e12, "V5-Nenhuma", 2510, "789"))
        svc.GuardaAlteracoesExame(e12.Disciplina, e12, "V5-Nenhuma", 2510)
        ' Room saving for an unknown season must also change nothing; the room rows checked above
        ' are not touched again.
        Call New GestaoSalasService().GuardaSalasNoExame(New DTOExamesRecuperacaoDisciplina("456", Nothing, "", "", "", Nothing, Nothing, "", "", True, salas), New DTOEpocaRecuperacao("V5-Nenhuma", False, False), 2510, e12.Disciplina)

        ' Only the exam with no enrolments is removed, leaving 2 in the period. The deletion is
        ' logged with the exam key wrapped in PK_ExameRecuperacao tags inside Descricao.
        svc.ApagaExamesSemInscricoes()
        Assert.Equal(2L, Valor("SELECT COUNT(*) FROM M_ExameRecuperacao WHERE FK_EpocaRecuperacao=@p0", epoca))
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM M_ExameRecuperacao WHERE PK_ExameRecuperacao=@p0", vazio))
        Assert.Equal(1L, Valor("SELECT COUNT(*) FROM M_Log WHERE Assuntos='Exame Apagado' AND Descricao LIKE @p0", "%<PK_ExameRecuperacao>" & vazio & "</PK_ExameRecuperacao>%"))
    End Sub

    <Fact>
    Public Sub J62_RecordsWrittenOralAndFinalGradesOfARecoveryExam()
        Dim c = NovaTurma(2511, Nothing, {6, 6, 6})
        Dim epoca = NovaEpoca(2511, "V5-Rec")
        ' Group 0, modules "123", with an oral part, so every enrolment is expected to report
        ' SujeitoExameOral.
        Dim exame = NovoExame(epoca, c.Disc, 0, "123", True)
        For Each a In c.Alunos
            Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao) VALUES (@p0,@p1)", a, exame)
        Next
        Dim svc As New AvaliacaoERecuperacaoService()

        ' Enrolments are found by subject display name, module code, season name and year.
        Dim inscritos = svc.CarregaAlunosMatriculadosExame(c.Nome, "123", "V5-Rec", 2511).OrderBy(Function(i) i.Processo).ToList()
        Assert.Equal(c.Processos, inscritos.Select(Function(i) i.Processo))
        ' Before grading, Nota is empty and the date is the sentinel date.
        Assert.True(inscritos.All(Function(i) i.SujeitoExameOral AndAlso i.Nota = "" AndAlso i.DataAvaliacao = New Date(1900, 1, 1)))

        ' Written 9 and oral 10 average 9,5, which rounds to 10; an oral below 8 keeps the grade sent.
        inscritos(0).NotaEscrita = "9" : inscritos(0).NotaOral = "10" : inscritos(0).Admitido = True
        ' The second student missed the oral and sent an empty grade; the third has no oral and
        ' sends 15.
        inscritos(1).NotaEscrita = "12" : inscritos(1).NotaOral = "7" : inscritos(1).Nota = "" : inscritos(1).FaltouOral = True
        inscritos(2).NotaEscrita = "15" : inscritos(2).NotaOral = "" : inscritos(2).Nota = "15"
        For Each i In inscritos
            i.DataAvaliacao = New Date(2025, 7, 3)
            svc.GuardaAvaliacoes(c.Nome, "123", "V5-Rec", 2511, i)
        Next
        Dim lidos = svc.CarregaAlunosMatriculadosExame(c.Nome, "123", "V5-Rec", 2511).OrderBy(Function(i) i.Processo).ToList()
        Assert.Equal({"10", "", "15"}, lidos.Select(Function(i) i.Nota))
        Assert.Equal({"10", "7", ""}, lidos.Select(Function(i) i.NotaOral))
        ' Admitido and FaltouOral are stored exactly as they were set.
        Assert.Equal({True, False, False}, lidos.Select(Function(i) i.Admitido))
        Assert.Equal({False, True, False}, lidos.Select(Function(i) i.FaltouOral))

        lidos(1).Nota = "11"
        svc.GuardaClassificacaoFinal(c.Nome, "123", "V5-Rec", 2511, lidos(1))
        ' Filtering on FK_Aluno alone works because each student has a single enrolment in this
        ' test.
        Assert.Equal(11, Valor("SELECT Nota FROM M_InscricaoExame WHERE FK_Aluno=@p0", c.Alunos(1)))
        ' An empty grade clears it.
        lidos(1).Nota = ""
        svc.GuardaClassificacaoFinal(c.Nome, "123", "V5-Rec", 2511, lidos(1))
        Assert.Equal(DBNull.Value, Valor("SELECT Nota FROM M_InscricaoExame WHERE FK_Aluno=@p0", c.Alunos(1)))

        ' The third student's grade belongs to the general group 21: a copy of the exam is made for it.
        svc.ActualizaExameNaInscricao(c.Nome, "123", "V5-Rec", 2511, lidos(2), 21)
        Dim novo = Database.Query("SELECT PK_ExameRecuperacao, SujeitoExameOral, HoraExEscrito FROM M_ExameRecuperacao WHERE FK_EpocaRecuperacao=@p0 AND FK_GrupoOpcaoDisciplinar=21", epoca).Rows(0)
        ' The copy for group 21 is expected without an oral part but keeps the written exam's
        ' time.
        Assert.Equal({False, "09:00"}, {CBool(novo(1)), novo(2)})
        ' The student's enrolment is moved to the new exam.
        Assert.Equal(novo(0), Valor("SELECT FK_ExameRecuperacao FROM M_InscricaoExame WHERE FK_Aluno=@p0", c.Alunos(2)))

        ' The season table has one row per enrolment across all of the period's exams.
        Dim epocaTabela = svc.CarregaAlunosMatriculadosEpoca("V5-Rec", 2511)
        Assert.Equal(3, epocaTabela.Rows.Count)
        ' DataTable.Select filters on the Processo column compared as text.
        Dim r0 = epocaTabela.Select("Processo = '" & c.Processos(0) & "'")(0)
        ' Every value comes back as text, with "Não"/"Sim" for the flags and Portuguese column
        ' names.
        Assert.Equal({c.Nome, "123", "9", "Não", "Sim", "10", "10"}, {r0("Disciplina"), r0("Modulo"), r0("Nota Escrita"), r0("Faltou Escrita"), r0("Admitido Prova Oral"), r0("Nota Oral"), r0("Nota Final")})
    End Sub

    <Fact>
    Public Sub J63_PassingRecoveryGradesGoIntoTheQualificationRecords()
        ' Plans hold {0, 0, 0, 12}, {0, 0, 0} and {11, 0, 0}. The first has four modules so its
        ' final can be computed once modules 1 to 3 are filled.
        Dim c = NovaTurma(2512, Nothing, {6, 6, 6}, {0, 0, 0, 12}, {0, 0, 0}, {11, 0, 0})
        Dim epoca = NovaEpoca(2512, "V5-Pauta")
        Dim bloco = NovoExame(epoca, c.Disc, 0, "123")
        Dim unico = NovoExame(epoca, c.Disc, 0, "2")
        ' Each triple is {exam, student index, grade}: the "123" block exam with 14 and 8, and the
        ' module-2 exam with 13.
        Dim notas = {({bloco, 0, 14}), ({bloco, 1, 8}), ({unico, 2, 13})}
        For Each n In notas
            Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao, Nota, DataAvaliacao) VALUES (@p0,@p1,@p2,@p3)", c.Alunos(n(1)), n(0), n(2), New Date(2025, 7, 4))
        Next

        Call New AvaliacaoERecuperacaoService().ActualizarNotasHabilitacoes("V5-Pauta", 2512)

        ' 14 fills modules 1 to 3 (final (14*3 + 12) / 4 = 13,5 -> 14); 8 is not a pass; 13 fills module 2 only.
        Assert.Equal({14, 14, 14, 12}, Modulos(c.HabDisc(0)))
        Assert.Equal(14, Final(c.HabDisc(0)))
        Assert.Equal({0, 0, 0}, Modulos(c.HabDisc(1)))
        Assert.Equal({11, 13, 0}, Modulos(c.HabDisc(2)))
        ' Module 3 is still 0, so no final mark is set.
        Assert.Equal(DBNull.Value, Final(c.HabDisc(2)))
        ' The module's grade date is copied from the enrolment's DataAvaliacao.
        Assert.Equal(New Date(2025, 7, 4), Valor("SELECT DataNota FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas=@p0 AND FK_Modulo=2", c.HabDisc(2)))
    End Sub

    <Fact>
    Public Sub J55_PlanGradeOnlyRisesAndStudentsWithoutPlanAreLeftOut()
        ' Group 24. Only the first student has a plan, holding {15, 12}.
        Dim c = NovaTurma(2513, 24, {6, 7}, {15, 12})
        Dim svc As New AvaliacaoServiceNew()

        Dim lista = svc.DaRegistoParaAvaliacao(c.OT, 1)
        Assert.Equal({c.Alunos(0)}, lista.Select(Function(x) x.IDAluno))
        ' No enrolment-module row is created for the student left out.
        Assert.Equal(0L, Valor("SELECT COUNT(*) FROM M_LinhaMatriculaModulo WHERE FK_LinhaMatricula=@p0", c.Linhas(1)))
        ' NotaHabilitacao comes from the plan, while Nota is 0 because the enrolment line has no
        ' grade yet.
        Assert.Equal({15, 0}, {lista(0).NotaHabilitacao, lista(0).Nota})
        Assert.Equal(New Date(2025, 1, 10), lista(0).DataNota)

        ' A lower grade reaches only the enrolment line; the alinea always follows.
        lista(0).Nota = 12 : lista(0).DataNota = New Date(1900, 1, 1) : lista(0).Fk_Alinea = 3
        svc.GuardaAvaliacoes(lista, "V5-prof")
        Assert.Equal({15, 12}, Modulos(c.HabDisc(0)))
        ' The plan keeps 15, so the final stays (15 + 12) / 2 = 13,5, rounded to 14.
        Assert.Equal(14, Final(c.HabDisc(0)))
        Assert.Equal(3, Valor("SELECT FK_Alinea FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas=@p0 AND FK_Modulo=1", c.HabDisc(0)))
        ' The lower grade is written only to the enrolment line.
        Assert.Equal(12, Valor("SELECT Nota FROM M_LinhaMatriculaModulo WHERE FK_LinhaMatricula=@p0", c.Linhas(0)))

        ' A higher grade with the placeholder date keeps the stored date; (17 + 12) / 2 = 14,5 gives 15.
        lista(0).Nota = 17
        svc.GuardaAvaliacoes(lista, "V5-prof")
        Assert.Equal({17, 12}, Modulos(c.HabDisc(0)))
        Assert.Equal(15, Final(c.HabDisc(0)))
        Assert.Equal(New Date(2025, 1, 10), Valor("SELECT DataNota FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas=@p0 AND FK_Modulo=1", c.HabDisc(0)))

        ' A shift whose offering has no curriculum row gives Nothing.
        Dim orfao = Id("INSERT INTO M_OfertaTurno (FK_OfertaCurricular) VALUES (505999)")
        ' An enrolment line on the orphan shift makes sure the Nothing result is not caused by an
        ' empty shift.
        Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula) VALUES (@p0,@p1,6)", c.Matriculas(0), orfao)
        Assert.Null(svc.DaRegistoParaAvaliacao(orfao, 1))
    End Sub

    <Fact>
    Public Sub J56_ThreeModuleSubjectsFillTheLastSlotsAndEquivalencesAreMarked()
        ' The first plan has three modules {0, 13, 11} and the second has two, {12, 0}.
        Dim c = NovaTurma(2514, Nothing, {6, 6}, {0, 13, 11}, {12, 0})
        ' Modules 1 and 2 of the first plan are marked as equivalences.
        Database.Exec("UPDATE M_HabilitacoesRecorrenteDisciplinasModulos SET NotaEquivalencia=1 WHERE FK_HabilitacoesRecorrenteDisciplinas=@p0 AND FK_Modulo<3", c.HabDisc(0))

        Dim alunos = New AvaliacaoDTService().LoadTurmaData(c.Turma)

        Dim a0 = alunos(0).Avaliacoes(0), a1 = alunos(1).Avaliacoes(0)
        ' A three-module subject is expected in slots M7 to M9 with M1 to M3 empty. Equivalence
        ' grades get " *", so even a 0 shows as "0 *".
        Assert.Equal({"", "", "", "0 *", "13 *", "11", "10/01/2025"}, {a0.M1, a0.M2, a0.M3, a0.M7, a0.M8, a0.M9, a0.M7Data})
        ' A two-module subject uses M1 and M2. The module-2 date is shown even though its grade of
        ' 0 shows as empty.
        Assert.Equal({"12", "", "", "11/01/2025"}, {a1.M1, a1.M2, a1.M7, a1.M2Data})
    End Sub

    <Fact>
    Public Sub J62_SuffixPicksTheExamGroupAndWrittenOnlyExamsGradeFromTheWrittenPart()
        Dim c = NovaTurma(2515, Nothing, {6, 6, 6})
        Dim epoca = NovaEpoca(2515, "V5-Grupos")
        Dim geral = NovoExame(epoca, c.Disc, 0, "1")
        ' Two exams for module "1": a general one (group 0) and one for group 24. All three
        ' students enrol in the group-24 exam.
        Dim esp = NovoExame(epoca, c.Disc, 24, "1")
        For Each a In c.Alunos
            Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao) VALUES (@p0,@p1)", a, esp)
        Next
        ' The first student is also in the general exam, which must stay ungraded.
        Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao) VALUES (@p0,@p1)", c.Alunos(0), geral)
        Dim svc As New AvaliacaoERecuperacaoService()
        ' The "(Esp. 10/11)" suffix is expected to select the group-24 exam; the plain name
        ' selects the general one.
        Dim nome = c.Nome & " (Esp. 10/11)"

        Dim inscritos = svc.CarregaAlunosMatriculadosExame(nome, "1", "V5-Grupos", 2515).OrderBy(Function(i) i.Processo).ToList()
        Assert.Equal(c.Processos, inscritos.Select(Function(i) i.Processo))
        ' The plain name is expected to reach only the general exam and its single enrolment.
        Assert.Single(svc.CarregaAlunosMatriculadosExame(c.Nome, "1", "V5-Grupos", 2515))
        Assert.Empty(svc.CarregaAlunosMatriculadosExame("V5-Nenhuma", "1", "V5-Grupos", 2515))

        ' 13 written passes and wins over the grade sent; 9 written keeps the grade sent.
        inscritos(0).NotaEscrita = "13" : inscritos(0).Nota = "5"
        inscritos(1).NotaEscrita = "9" : inscritos(1).Nota = "9"
        inscritos(2).NotaEscrita = "11" : inscritos(2).Nota = "11"
        inscritos.ForEach(Sub(i) svc.GuardaAvaliacoes(nome, "1", "V5-Grupos", 2515, i))
        ' A non-numeric written grade keeps the stored one; a non-numeric grade clears it.
        inscritos(2).NotaEscrita = "abc" : inscritos(2).Nota = "abc"
        svc.GuardaAvaliacoes(nome, "1", "V5-Grupos", 2515, inscritos(2))

        Dim lidos = svc.CarregaAlunosMatriculadosExame(nome, "1", "V5-Grupos", 2515).OrderBy(Function(i) i.Processo).ToList()
        Assert.Equal({"13", "9", ""}, lidos.Select(Function(i) i.Nota))
        Assert.Equal({"13", "9", "11"}, lidos.Select(Function(i) i.NotaEscrita))
        ' Grading through the suffixed name leaves the general exam's enrolment without a grade.
        Assert.Equal(DBNull.Value, Valor("SELECT Nota FROM M_InscricaoExame WHERE FK_ExameRecuperacao=@p0", geral))
    End Sub

    <Fact>
    Public Sub J63_GroupedModuleCodesAndOptionGroupsDecideTheRecordsReached()
        ' Nine modules, all 0, for both students.
        Dim nove = {0, 0, 0, 0, 0, 0, 0, 0, 0}
        ' Group 24 for the matrix and for both plans.
        Dim c = NovaTurma(2516, 24, {6, 6}, nove, nove)
        Dim epoca = NovaEpoca(2516, "V5-Blocos")
        ' The code "456" spreads a grade of 15 over modules 4 to 6 of a group-24 record.
        Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao, Nota) VALUES (@p0,@p1,15)", c.Alunos(0), NovoExame(epoca, c.Disc, 24, "456"))
        ' A NULL grade is expected to leave modules 7 to 9 untouched.
        Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao, Nota) VALUES (@p0,@p1,NULL)", c.Alunos(0), NovoExame(epoca, c.Disc, 24, "789"))
        ' The second student's 16 comes from a group-0 exam.
        Database.Exec("INSERT INTO M_InscricaoExame (FK_Aluno, FK_ExameRecuperacao, Nota) VALUES (@p0,@p1,16)", c.Alunos(1), NovoExame(epoca, c.Disc, 0, "789"))

        Call New AvaliacaoERecuperacaoService().ActualizarNotasHabilitacoes("V5-Blocos", 2516)

        Assert.Equal({0, 0, 0, 15, 15, 15, 0, 0, 0}, Modulos(c.HabDisc(0)))
        ' The other modules are still 0, so no final mark is set.
        Assert.Equal(DBNull.Value, Final(c.HabDisc(0)))
        ' The group-0 exam does not reach a group-24 record.
        Assert.Equal(nove, Modulos(c.HabDisc(1)))
    End Sub
End Class
