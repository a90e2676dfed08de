Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>
''' A class of the new model (years 2401-2419, school 404, names "M4-"): an official course whose CodigoInterno is
''' its own key, and the school's copy with the same code, whose curriculum rows the class's offers use. Subject 1
''' has one distribution (3 modules), subject 2 two (6 modules); each offer has shifts 1 and 2. Two students.
''' Keys are the database's own (auto-increment), so no other area's rows can clash.
''' </summary>
Friend Class CenarioMatricula
    ''' <summary>
    ''' Shared across every scenario in the run and incremented before each insert, so the first
    ''' student gets NumeroProcesso 404001, the next 404002, and no two students made by these tests
    ''' share a number.
    ''' </summary>
    Private Shared processo As Integer = 404000
    ''' <summary>
    ''' Filled by the instance constructor. The value Database.Exec returns for an INSERT is used as
    ''' the new row's key, and these keys are what the tests pass to the services and put in their
    ''' queries.
    ''' </summary>
    Public Ano, Oficial, Copia, Turma, AlunoA, AlunoB As Integer
    ''' <summary>
    ''' Each array has two slots, since VB's (1) is the upper bound. Slot i holds subject i+1: its
    ''' subject key, its curriculum row on the official course, the class's offer, and that offer's
    ''' shift 1 and shift 2 rows.
    ''' </summary>
    Public Disc(1), MatrizOficial(1), Oferta(1), Turno1(1), Turno2(1) As Integer
    ''' <summary>
    ''' Built last in the constructor from Turma, Copia, Oficial and the two offers. Matricula and
    ''' the class-level service calls receive it as the class.
    ''' </summary>
    Public TurmaDTO As DTOTurmaNew
    ''' <summary>
    ''' Joins module rows to their subject row (d) and, through Hab, to the record (h). The caller
    ''' must alias the module table as m. Because Hab ends in a space, a caller can append "WHERE"
    ''' straight after.
    ''' </summary>
    Public Const ModHab As String = " JOIN M_HabilitacoesRecorrenteDisciplinas d ON d.PK_HabilitacoesRecorrenteDisciplinas = m.FK_HabilitacoesRecorrenteDisciplinas" & Hab
    ''' <summary>
    ''' Starts and ends with a space, so callers can glue it after a table alias (including after
    ''' "LEFT") and follow it directly with "WHERE" or "SET".
    ''' </summary>
    Public Const Hab As String = " JOIN M_HabilitacoesRecorrente h ON h.PK_HabilitacoesRecorrente = d.FK_HabilitacoesRecorrente "

    ''' <summary>
    ''' Runs once, before the class is first used. INSERT IGNORE keeps these fixed keys from failing
    ''' when the rows already exist from an earlier run.
    ''' </summary>
    Shared Sub New()
        ' Reference rows the code treats as fixed: modules 1-9 (Fk_Modulo is a module number), school years 14-16
        ' (10th-12th), situations and guardian kinships.
        For i As Integer = 1 To 9
            ' @p0 fills the key, Codigo and Numero alike, so module i has key i and number i.
            Database.Exec("INSERT IGNORE INTO C_ModuloCurricular (PK_ModuloCurricular, Codigo, Designacao, Numero) VALUES (@p0, @p0, @p1, @p0)", i, "M4-Módulo " & i)
        Next
        For i As Integer = 14 To 16
            ' The designation is the key minus 4: key 14 gets "10", 15 gets "11", 16 gets "12".
            Database.Exec("INSERT IGNORE INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (@p0, @p1)", i, (i - 4).ToString)
        Next
        ' Each entry is "key:abbreviation". The tests use 6 for a fresh enrolment, 10 after
        ' PassaAMT and 3 after a transfer.
        For Each s As String In {"3:T", "6:M", "10:MT"}
            ' Split on the colon: the first part, converted with CInt, is the key; the second part
            ' is the abbreviation.
            Database.Exec("INSERT IGNORE INTO D_SituacaoMatricula (PK_SituacaoMatricula, Abreviatura) VALUES (@p0, @p1)", CInt(s.Split(":"c)(0)), s.Split(":"c)(1))
        Next
        ' Keys 1, 2 and 9 are the Tipo values the guardian tests expect for the father, the mother
        ' and the student himself.
        For Each p As Integer In {1, 2, 9}
            Database.Exec("INSERT IGNORE INTO D_ParentescoMISI (ID, Parentesco) VALUES (@p0, 'M4-Parentesco')", p)
        Next
    End Sub

    ''' <summary>Every query of these jobs is per student or per class, except the batches by year (J49, J52): their
    ''' scenarios take a year of their own, the others share 2419.</summary>
    Public Sub New(Optional fkAno As Integer = 14, Optional ano As Integer = 2419)
        ' VB names are case-insensitive, so the parameter ano hides the field Ano. Me. is needed
        ' to reach the field; later uses of Ano in this constructor read the parameter, which
        ' holds the same value.
        Me.Ano = ano
        ' The official course is inserted first, because its CodigoInterno can only be its key
        ' once that key is known.
        Oficial = CInt(Database.Exec("INSERT INTO C_Curso (Nome, CursoOficial, FK_Escola) VALUES ('M4-Curso oficial', 1, 404)"))
        ' Stored as text so the copy can carry the same code. This shared code is what ties the
        ' class, which uses the copy, to the official course, which J43 and J52 expect on the
        ' qualification records.
        Database.Exec("UPDATE C_Curso SET CodigoInterno = @p0 WHERE PK_Curso = @p1", Oficial.ToString, Oficial)
        ' The school's copy: CursoOficial 0 and the official course's code. The class's offers are
        ' built on this course's curriculum rows.
        Copia = CInt(Database.Exec("INSERT INTO C_Curso (Nome, CodigoInterno, CursoOficial, FK_Escola) VALUES ('M4-Curso', @p0, 0, 404)", Oficial.ToString))
        ' Offer number 1 and the given school year, 14 by default. J44 builds an earlier class
        ' with the same offer number to test the reach-back lookups.
        Turma = CInt(Database.Exec("INSERT INTO M_Turma (AnoLectivo, Designacao, FK_Ano, NumeroOfertaCurso) VALUES (@p0, 'M4-A', @p1, 1)", Ano, fkAno))
        Dim lista As New List(Of DTODisciplinasDaTurma)
        ' i = 0 builds subject 1 and i = 1 builds subject 2. The ordem i+1 also decides how many
        ' distributions each curriculum row gets.
        For i As Integer = 0 To 1
            Disc(i) = CInt(Database.Exec("INSERT INTO C_Disciplina (NomeExtenso) VALUES (@p0)", "M4-Disciplina " & (i + 1)))
            ' Kept for tests that need the official curriculum row, such as J53, which puts an
            ' offer of class 38 on it.
            MatrizOficial(i) = Matriz(Oficial, Disc(i), i + 1)
            ' The copy's curriculum row for the same subject and order. Only the offer refers to
            ' it.
            Dim mCopia = Matriz(Copia, Disc(i), i + 1)
            ' Ordem follows the subject, so listings that keep order show subject 1 before subject
            ' 2.
            Oferta(i) = CInt(Database.Exec("INSERT INTO M_OfertaCurricular (FK_Turma, FK_MatrizCurricular, FK_Escola, Ordem) VALUES (@p0, @p1, 404, @p2)", Turma, mCopia, i + 1))
            ' Two shifts per offer: most tests enrol on shift 1, and J45 and J48 use shift 2.
            Turno1(i) = CInt(Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", Oferta(i)))
            Turno2(i) = CInt(Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 2)", Oferta(i)))
            ' The DTO carries the offer, the subject, its name, the copy's curriculum row and the
            ' order, matching the rows just inserted.
            lista.Add(New DTODisciplinasDaTurma(Oferta(i), Disc(i), 0, "M4-Disciplina " & (i + 1), 3, 2, 3, mCopia, i + 1, "", 1))
        Next
        ' Names were picked so that Alberto sorts before Beatriz; J47 expects AlunoB to get order
        ' number 1.
        AlunoA = Aluno("M4-Beatriz")
        AlunoB = Aluno("M4-Alberto")
        ' The copy is the class's course and the official key, as text, is its code, mirroring the
        ' two C_Curso rows above.
        TurmaDTO = New DTOTurmaNew(Turma, fkAno, "M4-A", 0, 0, 0, Copia, lista, "M4-Curso", Oficial.ToString, 0, False, False, Ano)
    End Sub

    ''' <summary>
    ''' Inserts a curriculum row and then one distribution per value of ordem. The component is 1,
    ''' the option group 0, and the row is active.
    ''' </summary>
    Private Function Matriz(curso As Integer, disc As Integer, ordem As Integer) As Integer
        Dim id = CInt(Database.Exec("INSERT INTO C_MatrizCurricular (FK_Curso, FK_Disciplina, FK_GrupoOpcaoDisciplinar, FK_ComponenteFormacao, Ordem, Ativo) VALUES (@p0, @p1, 0, 1, @p2, 1)", curso, disc, ordem))
        ' Distribution years run from 10 upward: ordem 1 gives year 10 only, and ordem 2 gives
        ' years 10 and 11.
        For d As Integer = 1 To ordem
            Database.Exec("INSERT INTO C_DistribuicaoCurricular (FK_MatrizCurricular, Ano, FK_Escola) VALUES (@p0, @p1, 404)", id, 9 + d)
        Next
        ' Returns the curriculum row's key, not a distribution key.
        Return id
    End Function

    ''' <summary>
    ''' Shared so tests can add students beyond the scenario's two, as J53 does. The parents' names
    ''' are the student's name plus " Mãe" or " Pai"; J49 and the father test expect exactly those
    ''' names. The email and NIF are what J49 expects on the mother.
    ''' </summary>
    Public Shared Function Aluno(nome As String) As Integer
        ' Incremented before the insert, so the counter always holds the last number used.
        processo += 1
        Return CInt(Database.Exec("INSERT INTO I_IdentAluno (Nome, NumeroProcesso, Nascimento, FK_Escola, Mae, Pai, Email_Mae, NFiscalMAE, Residencia) VALUES (@p0, @p1, '2000-05-01', 404, @p2, @p3, 'mae@m4.pt', 123456789, 'M4-Rua')",
                                     nome, processo, nome & " Mãe", nome & " Pai"))
    End Function

    ''' <summary>Gives the student the parish Q40102 (municipality Q401, district Q4); returns the district's key.</summary>
    Public Shared Function Freguesia(aluno As Integer) As Integer
        ' Fixed keys inserted with INSERT IGNORE, so calling this for several students or tests
        ' does not fail on duplicates.
        Database.Exec("INSERT IGNORE INTO D_DistritosMISI (PK_DistritosMISI, CodDist) VALUES (404902, 'Q4')")
        Database.Exec("INSERT IGNORE INTO D_ConcelhosMISI (PK_ConcelhosMISI, CodConc, Concelho) VALUES (404903, 'Q401', 'M4-Concelho')")
        Database.Exec("INSERT IGNORE INTO D_FreguesiasMISI (PK_FreguesiasMISI, CodFreg, Freguesia) VALUES (404901, 'Q40102', 'M4-Freguesia')")
        ' Only the parish key is written on the student. J48 and the guardian-copy test expect the
        ' district, and J48 also the municipality 404903, to come out on the guardian.
        Database.Exec("UPDATE I_IdentAluno SET ID_Freguesia_Residencia = 404901 WHERE PK_IdentAluno = @p0", aluno)
        ' Returns the literal district key inserted above, so callers can compare it with a
        ' guardian's FK_Distrito.
        Return 404902
    End Function

    ''' <summary>Enrols the student in every subject of the class (situation 6), as the enrolment screen does.</summary>
    Public Function Matricula(aluno As Integer) As DTOMatriculaNew
        ' Converts the class's subjects into enrolment lines for this student and year, and then
        ' saves them.
        Dim srv As New MatriculaService
        Dim discs = srv.ConverteDisciplinasTurmaParaMatricula(TurmaDTO, aluno, Ano)
        ' Every line is forced to situation 6 before saving. The rules test shows that a subject
        ' in a situation other than 6 or 7 gets no line and no record subject.
        discs.ForEach(Sub(d) d.FK_Situacao = 6)
        ' Nothing as the existing enrolment creates a new one. J43 and the rules test pass an
        ' existing enrolment in this place to change it.
        Return srv.CriaMatriculaNaTurma(TurmaDTO, aluno, discs, Nothing, "M4-secretaria")
    End Function

    ''' <summary>
    ''' Returns the raw first cell of the first row, so COUNT(*) comes back as a Long (hence the 0L
    ''' and 1L in the asserts). Rows(0) throws when the query returns no rows.
    ''' </summary>
    Public Shared Function Valor(sql As String, ParamArray valores() As Object) As Object
        Return Database.Query(sql, valores).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Every row's first cell is converted with Convert.ToString, which is why the tests compare
    ''' numeric columns with string arrays such as {"6", "6"}.
    ''' </summary>
    Public Shared Function Coluna(sql As String, ParamArray valores() As Object) As List(Of String)
        Return Database.Query(sql, valores).Rows.Cast(Of DataRow).Select(Function(r) Convert.ToString(r(0))).ToList()
    End Function
End Class

''' <summary>
''' In xUnit, tests in the same named collection do not run in parallel with each other, so these
''' tests do not touch the shared database at the same time.
''' </summary>
<Collection("db")>
Public Class MatriculasTests

    ''' <summary>J43: two students enrolled in a class; lines, guardian and qualification record are created, then a subject is dropped and an enrolment deleted.</summary>
    <Fact>
    Public Sub J43_MatriculaNaTurmaCriaLinhasEncarregadoEHabilitacoes()
        Dim c As New CenarioMatricula()
        Dim srv As New MatriculaService
        Dim a = c.Matricula(c.AlunoA)
        Dim b = c.Matricula(c.AlunoB)

        ' The Matricula helper forces situation 6, so each of the two subjects gives one line.
        Assert.Equal({"6", "6"}, CenarioMatricula.Coluna("SELECT FK_SituacaoMatricula FROM M_LinhaMatricula WHERE FK_Matricula = @p0", a.PK_Matricula))
        ' The test expects the guardian created with the enrolment to carry the student's own
        ' name.
        Assert.Equal("M4-Beatriz", CenarioMatricula.Valor("SELECT e.Nome FROM M_Matricula m JOIN D_EncarregadoEducacao e ON e.PK_EncarregadoEducacao = m.EncarregadoEducacao WHERE m.PK_Matricula = @p0", a.PK_Matricula))
        ' The class uses the copy, but the test expects the record to be on the official course,
        ' which shares its CodigoInterno.
        Assert.Equal(c.Oficial.ToString, CenarioMatricula.Valor("SELECT FK_Curso FROM M_HabilitacoesRecorrente WHERE FK_Aluno = @p0", c.AlunoB).ToString)
        Assert.True(srv.VerificaAlunoJaMatriculaNaTurma(c.AlunoA, c.Turma))
        ' With the student's own class as the third argument, the test expects False.
        Assert.False(srv.VerificaAlunoJaMatricula(c.AlunoA, c.Ano, c.Turma))

        ' Only subject 2 is resubmitted with the existing enrolment a, now in situation 0. The
        ' test expects a single subject in the result and one line left.
        a.ListaDisciplinasMatricula(1).FK_Situacao = 0
        Dim alterada = srv.CriaMatriculaNaTurma(c.TurmaDTO, c.AlunoA, New List(Of DTODisciplinasMatriculaNew) From {a.ListaDisciplinasMatricula(1)}, a, "M4-secretaria")
        Assert.Single(alterada.ListaDisciplinasMatricula)
        Assert.Equal(1L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_LinhaMatricula WHERE FK_Matricula = @p0", a.PK_Matricula))

        ' The test expects the enrolment row and all its lines to be gone.
        srv.ApagaMatricula(b, "M4-secretaria")
        Assert.Equal(0L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_Matricula WHERE PK_Matricula = @p0", b.PK_Matricula))
        Assert.Equal(0L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_LinhaMatricula WHERE FK_Matricula = @p0", b.PK_Matricula))
    End Sub

    ''' <summary>J44: the class's and the student's enrolments, and the id lookups, which for an 11th-year class reach back to the 10th-year line.</summary>
    <Fact>
    Public Sub J44_ListaMatriculasDaTurmaEDoAluno()
        ' An 11th-year class (FK_Ano 15), so the lookups at the end can reach back to a 10th-year
        ' line.
        Dim c As New CenarioMatricula(fkAno:=15)
        Dim srv As New MatriculaService
        Dim a = c.Matricula(c.AlunoA)
        c.Matricula(c.AlunoB)
        ' The student's 10th-year enrolment of the year before, in a class of the same course and offer number.
        Dim t10 = Database.Exec("INSERT INTO M_Turma (AnoLectivo, Designacao, FK_Ano, NumeroOfertaCurso) VALUES (2418, 'M4-10A', 14, 1)")
        ' Copies the curriculum row of subject 2's offer. Subject 2 has distributions in years 10
        ' and 11, so the new offer is the 10th-year offer of the same subject.
        Dim o10 = Database.Exec("INSERT INTO M_OfertaCurricular (FK_Turma, FK_MatrizCurricular) SELECT @p0, FK_MatrizCurricular FROM M_OfertaCurricular WHERE PK_OfertaCurricular = @p1", t10, c.Oferta(1))
        ' A bare enrolment for Beatriz with only the student set, linked to the older class only
        ' through the line below.
        Dim m10 = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", c.AlunoA))
        Dim tu10 = Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", o10)
        ' l10 is the second key J44 expects from the line-list lookup.
        Dim l10 = CInt(Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1)", m10, tu10))

        Dim lista = srv.DaMatriculasDaTurma(c.TurmaDTO)
        ' Names are sorted before comparing, so the order the service returns does not matter.
        Assert.Equal({"M4-Alberto", "M4-Beatriz"}, lista.Select(Function(m) m.NomeAluno).OrderBy(Function(n) n).ToArray())
        Assert.All(lista, Sub(m) Assert.Equal(2, m.ListaDisciplinasMatricula.Count))
        Dim doAluno = srv.DaMatriculasAluno(a.PK_Matricula)
        Assert.Equal({"M4-Disciplina 1", "M4-Disciplina 2"}, doAluno.ListaDisciplinasMatricula.Select(Function(d) d.NomeDisciplina).ToArray())
        Assert.Equal({"M4-A"}, srv.DaTurmasAlunoDoAno(c.AlunoA, c.Ano).ToArray())
        ' The expected name is built from the year ("11º"), the class designation and the copy
        ' course's name.
        Assert.Equal("11º M4-A - M4-Curso", srv.DaMatriculasAlunoAno(c.AlunoA, c.Ano).Rows(0)("Nome"))
        Assert.Equal(a.PK_Matricula, srv.DaIDMatriculaAluno(c.AlunoA, c.Turma))
        Dim linha = srv.DaIDLinhaMatriculaPelaMatriculaDisciplina(a.PK_Matricula, c.Disc(1))
        Assert.Equal(a.ListaDisciplinasMatricula(1).FK_LinhaMatricula, linha)
        ' Sorted because only the set of enrolments matters: this year's and the 10th-year one
        ' made above.
        Assert.Equal({a.PK_Matricula, m10}, srv.DaListaIDsMatriculasCursoAluno(c.AlunoA, c.Turma).OrderBy(Function(x) x).ToArray())
        ' Not sorted: the test expects the line it was given first, followed by the 10th-year line
        ' l10.
        Assert.Equal({linha, l10}, srv.DaListaIDLinhasMatriculasCursoAluno(c.AlunoA, c.Turma, linha, a.PK_Matricula, c.Disc(1), c.Ano).ToArray())
    End Sub

    ''' <summary>J45: the subject's enrolled students and their shift; one is moved to shift 2.</summary>
    <Fact>
    Public Sub J45_TurnosDosAlunosNaDisciplina()
        Dim c As New CenarioMatricula()
        Dim srv As New MatriculaService
        Dim a = c.Matricula(c.AlunoA)
        c.Matricula(c.AlunoB)

        ' Beatriz's subject 1 line is moved to shift 2 of offer 0.
        srv.GuardaTurnoMatricula(a.ListaDisciplinasMatricula(0).FK_LinhaMatricula, c.Oferta(0), 2)
        ' The offer has no shift 3. The assertions below expect Beatriz to stay on shift 2 after
        ' this call.
        srv.GuardaTurnoMatricula(a.ListaDisciplinasMatricula(0).FK_LinhaMatricula, c.Oferta(0), 3)

        Dim lista = srv.DaListaMatriculasNaDisciplina(c.Oferta(0))
        Assert.Equal(2, lista.Count)
        Assert.Equal(2, lista.Single(Function(l) l.Nome = "M4-Beatriz").Turno)
        ' Alberto was not moved, so the test expects the shift 1 that the enrolment gave him.
        Assert.Equal(1, lista.Single(Function(l) l.Nome = "M4-Alberto").Turno)
    End Sub

    ''' <summary>J46: date, class change ('MT') and back, situation dates, transfer and its removal, annulment down to the modules.</summary>
    <Fact>
    Public Sub J46_SituacoesDaMatricula()
        Dim c As New CenarioMatricula()
        Dim srv As New MatriculaService
        Dim a = c.Matricula(c.AlunoA)
        ' Ordered by line key so the first value is subject 1's line and the second is subject
        ' 2's.
        Dim linhas = "SELECT FK_SituacaoMatricula FROM M_LinhaMatricula WHERE FK_Matricula = @p0 ORDER BY PK_LinhaMatricula"

        ' The date goes in as the text "2024-09-15" and the test expects it back as a Date.
        srv.GuardaDatasMatricula(a.PK_Matricula, "2024-09-15")
        Assert.Equal(New Date(2024, 9, 15), CenarioMatricula.Valor("SELECT DataMatricula FROM M_Matricula WHERE PK_Matricula = @p0", a.PK_Matricula))
        ' The test expects both lines in situation 10 and the class no longer among the student's
        ' classes of the year.
        srv.PassaAMT(a.PK_Matricula, New Date(2025, 1, 10))
        Assert.Equal({"10", "10"}, CenarioMatricula.Coluna(linhas, a.PK_Matricula))
        Assert.Empty(srv.DaTurmasAlunoDoAno(c.AlunoA, c.Ano))
        srv.LimpaMT(a.PK_Matricula)
        ' LimpaMT brings both lines back to 6 and RefreshDataSit stamps the given date on them, as
        ' the next two asserts check.
        srv.RefreshDataSit(a.PK_Matricula, New Date(2025, 2, 1))
        Assert.Equal({"6", "6"}, CenarioMatricula.Coluna(linhas, a.PK_Matricula))
        Assert.Equal(2L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_LinhaMatricula WHERE FK_Matricula = @p0 AND DataSituacao = '2025-02-01'", a.PK_Matricula))

        ' The test expects both lines in situation 3 and the transfer's school name readable
        ' through CarregaTransicao.
        srv.GuardaTransferencia(0, a.PK_Matricula, 2, 404123, "M4-Escola destino")
        Assert.Equal({"3", "3"}, CenarioMatricula.Coluna(linhas, a.PK_Matricula))
        Assert.Equal("M4-Escola destino", srv.CarregaTransicao(a.PK_Matricula).NomeEscola)
        ' The transfer's key is read from the table because GuardaTransferencia does not hand it
        ' back here.
        srv.ApagaTransferencia(CInt(CenarioMatricula.Valor("SELECT PK_MatriculaTransferida FROM M_MatriculaTransferida WHERE FK_Matricula = @p0", a.PK_Matricula)))
        Assert.True(srv.CarregaTransicao(a.PK_Matricula).IsNew)

        ' Only subject 1 is annulled, with situation 4 and a date.
        Dim d = a.ListaDisciplinasMatricula(0)
        d.FK_Situacao = 4 : d.DataSituacao = New Date(2025, 3, 1)
        srv.GuardaAnulacaoMatricula(New List(Of DTODisciplinasMatriculaNew) From {d}, a)
        ' Subject 2 keeps the 3 from the transfer.
        Assert.Equal({"4", "3"}, CenarioMatricula.Coluna(linhas, a.PK_Matricula))
        ' DISTINCT collapses subject 1's module rows, so a single "4" means every one of them took
        ' the annulment.
        Assert.Equal({"4"}, CenarioMatricula.Coluna("SELECT DISTINCT m.FK_Situacao FROM M_HabilitacoesRecorrenteDisciplinasModulos m" & CenarioMatricula.ModHab & "WHERE h.FK_Aluno = @p0 AND d.FK_Disciplina = @p1", c.AlunoA, c.Disc(0)))
        d.FK_Situacao = 6
        ' Subject 1's line goes back to 6 while subject 2 keeps 3.
        srv.GuardaSituacoesMatricula(New List(Of DTODisciplinasMatriculaNew) From {d})
        Assert.Equal({"6", "3"}, CenarioMatricula.Coluna(linhas, a.PK_Matricula))
    End Sub

    ''' <summary>
    ''' The transfer row is inserted directly rather than through GuardaTransferencia. Its key then
    ''' comes from CarregaTransicao, not from the table.
    ''' </summary>
    <Fact>
    Public Sub J46_ApagaATransferenciaLida()
        Dim srv As New MatriculaService
        ' Student 0, as this test only needs an enrolment key.
        Dim mat = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (0)"))
        Database.Exec("INSERT INTO M_MatriculaTransferida (FK_Matricula, NomeEscola) VALUES (@p0, 'M4-Escola lida')", mat)
        srv.ApagaTransferencia(srv.CarregaTransicao(mat).Pk_MatriculaTransferida)
        Assert.True(srv.CarregaTransicao(mat).IsNew)
    End Sub

    ''' <summary>J47: the class numbered alphabetically, then one number set by hand.</summary>
    <Fact>
    Public Sub J47_NumerosDeOrdemNaTurma()
        Dim c As New CenarioMatricula()
        Dim srv As New MatriculaService
        Dim a = c.Matricula(c.AlunoA)
        Dim b = c.Matricula(c.AlunoB)
        Dim ordem = "SELECT NumeroOrdemTurma FROM M_Matricula WHERE PK_Matricula = @p0"

        ' Alberto sorts before Beatriz, so enrolment b is expected to get 1 and a to get 2.
        srv.OrdenaAlfabeticamente(c.TurmaDTO)
        Assert.Equal(1, CenarioMatricula.Valor(ordem, b.PK_Matricula))
        Assert.Equal(2, CenarioMatricula.Valor(ordem, a.PK_Matricula))
        ' A number set by hand does not need to follow on from the alphabetical ones: 7 with only
        ' two students.
        srv.GuardaOrdemNaTurma(7, a.PK_Matricula)
        Assert.Equal(7, CenarioMatricula.Valor(ordem, a.PK_Matricula))
    End Sub

    ''' <summary>J48: guardian edited in place and read back, remarks, supplementary and statistical data; a second enrolment copies the guardian.</summary>
    <Fact>
    Public Sub J48_DadosComplementaresDaMatricula()
        Dim c As New CenarioMatricula()
        Dim srv As New MatriculaService
        ' Called before Matricula so that the guardian created with the enrolment can take the
        ' parish's district and municipality.
        Dim distrito = CenarioMatricula.Freguesia(c.AlunoA)
        Dim a = c.Matricula(c.AlunoA)
        ' The guardian key is kept so the tests can check that editing it does not replace it.
        Dim ee = CInt(CenarioMatricula.Valor("SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = @p0", a.PK_Matricula))
        ' The guardian made from the student's data takes the district and municipality of the student's parish.
        Assert.Equal({distrito, 404903}, Database.Query("SELECT FK_Distrito, FK_Concelho FROM D_EncarregadoEducacao WHERE PK_EncarregadoEducacao = @p0", ee).Rows(0).ItemArray.Select(Function(v) CInt(v)).ToArray())

        ' Positional arguments. The test checks the kind 2, the name, the address and, at position
        ' 18 of the read-back, the 9998 passed here.
        srv.GravaDadosMatriculaEncEdu(a.PK_Matricula, 2, "M4-Maria", "M4-Rua 1", 0, "210000000", "910000000", "", "maria@m4.pt", 123456789, 620, 620, 0, 0, 0, 13, 9998, 8)
        ' The guardian is edited in place: the enrolment still points to the same key.
        Assert.Equal(ee, CenarioMatricula.Valor("SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = @p0", a.PK_Matricula))
        Dim dados = srv.DaDadosEncarregadoEducacao(ee)
        ' The read-back list has 20 entries, in the order checked below.
        Assert.Equal(20, dados.Count)
        Assert.Equal({"2", "M4-Maria", "M4-Rua 1"}, dados.Take(3).ToArray())
        Assert.Equal("9998", dados(18))

        srv.GravaDadosMatriculaObservacoes(a.PK_Matricula, "M4-Observação")
        ' The start date is given as day-month-year text ("01-10-2024") and expected back as
        ' 2024-10-01. The empty validity text is expected as NULL.
        srv.GravaDadosMatriculaSuplementar(a.PK_Matricula, 1, 0, 1, True, False, "A", "B", 1, 2, 3, 0, "", 0, 1.5, "", "01-10-2024", "", 2, True, 0, 1, 0, 1)
        ' The unparseable "sem data" is expected to leave DataTrabalhadorEstudante NULL.
        srv.GravaDadosMatriculaEstatistico(a.PK_Matricula, 1, 0, 2.5, False, True, 4, 1, "sem data")
        Dim m = Database.Query("SELECT * FROM M_Matricula WHERE PK_Matricula = @p0", a.PK_Matricula).Rows(0)
        Assert.Equal("M4-Observação", m("Observacoes"))
        Assert.Equal({True, False, True, True}, {CBool(m("AutorizaSairLivre")), CBool(m("AutorizaSairAlmoco")), CBool(m("AutorizaSairTempo")), CBool(m("TrabalhadorEstudante"))})
        Assert.Equal(New Date(2024, 10, 1), m("Inicio_Cooperacao"))
        Assert.Equal(DBNull.Value, m("Validade_Cooperacao"))
        Assert.Equal({True, False}, {CBool(m("TemComputador")), CBool(m("TemInternet"))})
        Assert.Equal(2.5, m("HorasApoio"))
        Assert.Equal(DBNull.Value, m("DataTrabalhadorEstudante"))

        ' A second enrolment of the same year with no guardian gets its own copy of the first one.
        Dim segunda = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno, EncarregadoEducacao) VALUES (@p0, 0)", c.AlunoA))
        Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula) VALUES (@p0, @p1, 6)", segunda, c.Turno2(1))
        ' The test expects a new guardian, with the edited name, as a copy of the first one.
        Dim novo = srv.TentaCriarEE(segunda, c.Ano)
        Assert.NotEqual(ee, novo)
        Assert.Equal("M4-Maria", CenarioMatricula.Valor("SELECT Nome FROM D_EncarregadoEducacao WHERE PK_EncarregadoEducacao = @p0", novo))
        ' A second call returns the same key, so the enrolment now counts as having a guardian and
        ' nothing new is made.
        Assert.Equal(novo, srv.TentaCriarEE(segunda, c.Ano))
    End Sub

    ''' <summary>J49: the batch gives every enrolment of the year without a guardian the student's mother.</summary>
    <Fact>
    Public Sub J49_CriaEECriaAMaeComoEncarregadoDasMatriculasSemEE()
        ' Year 2401 is this test's own, so the batch finds only the enrolments made here.
        Dim c As New CenarioMatricula(ano:=2401)
        Dim semEE As New List(Of Integer)
        For Each aluno As Integer In {c.AlunoA, c.AlunoB}
            ' Beatriz's enrolment gets 0 and Alberto's gets Nothing, so both forms of "no
            ' guardian" go through the batch.
            Dim m = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno, EncarregadoEducacao) VALUES (@p0, @p1)", aluno, If(aluno = c.AlunoA, 0, CType(Nothing, Object))))
            ' A two-row insert that reuses @p0: one line on shift 1 of each offer.
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1), (@p0, @p2)", m, c.Turno1(0), c.Turno1(1))
            semEE.Add(m)
        Next

        ' The batch runs over the whole year with the mother as the guardian kind.
        Call New CriaEE().Run(c.Ano, CriaEE.TipoEE.mae)

        For i As Integer = 0 To 1
            Dim ee = Database.Query("SELECT e.Nome, e.Tipo, e.Email, e.NIF FROM M_Matricula m JOIN D_EncarregadoEducacao e ON e.PK_EncarregadoEducacao = m.EncarregadoEducacao WHERE m.PK_Matricula = @p0", semEE(i)).Rows(0)
            Assert.Equal(If(i = 0, "M4-Beatriz Mãe", "M4-Alberto Mãe"), ee("Nome"))
            ' The mother's email and NIF are the values the Aluno helper wrote on the student, and
            ' Tipo 2 is the mother kind.
            Assert.Equal({"2", "mae@m4.pt", "123456789"}, {ee("Tipo").ToString, ee("Email").ToString, ee("NIF").ToString})
        Next
    End Sub

    ''' <summary>J50: the enrolment screen's module grid and the per-term module situations, read and saved.</summary>
    <Fact>
    Public Sub J50_GrelhaDeModulosESituacoesPorPeriodo()
        Dim c As New CenarioMatricula()
        Dim a = c.Matricula(c.AlunoA)

        ' The grid for Beatriz's 10th-year enrolment, where both subjects are in the enrolment.
        Dim grelha = New MatriculaService().DaRegistosDaMatriculaHabilitacao(a)
        Assert.Equal({"M4-Disciplina 1", "M4-Disciplina 2"}, grelha.Select(Function(g) g.NomeDisciplina).ToArray())
        Assert.All(grelha, Sub(g) Assert.True(g.DisciplinaNaMatricula))
        ' Subject 1 has 3 modules. The test expects them in the 12th-year slots (1, 2, 3) and the
        ' earlier slots empty (0).
        Assert.Equal({0, 0, 1, 2, 3}, {grelha(0).Modulo10_1.NumeroModulo, grelha(0).Modulo11_3.NumeroModulo, grelha(0).Modulo12_1.NumeroModulo, grelha(0).Modulo12_2.NumeroModulo, grelha(0).Modulo12_3.NumeroModulo})
        ' Subject 2 has 6 modules. The test expects modules 1-3 in the 10th-year slots and 4-6 in
        ' the 11th-year slots, with the 12th-year slots empty.
        Assert.Equal({1, 4, 6, 0}, {grelha(1).Modulo10_1.NumeroModulo, grelha(1).Modulo11_1.NumeroModulo, grelha(1).Modulo11_3.NumeroModulo, grelha(1).Modulo12_1.NumeroModulo})
        Dim doCurso = New CursoRecorrenteService(c.Copia).DaRegistosDaMatriculaHabilitacao(a)
        ' The course service is expected to point at the same module rows as MatriculaService.
        Assert.Equal(grelha.Select(Function(g) g.Modulo12_1.Pk_HabModulo), doCurso.Select(Function(g) g.Modulo12_1.Pk_HabModulo))
        Assert.Equal(2, New CursoRecorrenteService(c.Copia).DaRegistosDaMatriculaHabilitacao2(a).Count)

        ' The 10th-year block (modules 1-3) took the enrolment's situation 6.
        Dim situacoes = New SituacaoModuloService().GetDisciplinasMatricula(a.PK_Matricula)
        Assert.Equal(2, situacoes.Count)
        Assert.All(situacoes, Sub(s) Assert.Equal({6, 6, 6, 6}, {s.idSituacao, s.idSituacao1, s.idSituacao2, s.idSituacao3}))
        ' Subject 2's second situation is set to 3. The test reads it back as period 2 of year 14,
        ' with period 1 left at 6.
        situacoes(1).idSituacao2 = 3
        Call New SituacaoModuloService().SaveSituacoes(situacoes)
        Assert.Equal(3, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(1), 0, 14, 2))
        Assert.Equal(6, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(1), 0, 14, 1))

        ' The 10th-year slots of a 3-module subject are placeholders (key 0): saving them inserts no module row.
        Dim semDisciplina = "SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas IS NULL OR FK_HabilitacoesRecorrenteDisciplinas = 0"
        ' Counted before and after the save so that other tests' rows do not affect the
        ' comparison.
        Dim vazios = CenarioMatricula.Valor(semDisciplina)
        Call New CursoRecorrenteService(c.Copia).GuardaSituacaoHabilitacoes(grelha(0), 14)
        Assert.Equal(vazios, CenarioMatricula.Valor(semDisciplina))

        ' The 12th-year slots, which hold real module keys, are placed in the 10th-year slots so
        ' that the save below writes through year 14.
        grelha(0).Modulo10_1 = grelha(0).Modulo12_1
        grelha(0).Modulo10_2 = grelha(0).Modulo12_2
        grelha(0).Modulo10_3 = grelha(0).Modulo12_3
        grelha(0).Modulo10_1.Fk_Situacao = 10
        Call New CursoRecorrenteService(c.Copia).GuardaSituacaoHabilitacoes(grelha(0), 14)
        ' Period 1 of year 14 for subject 1 now reads the situation 10 set on the slot.
        Assert.Equal(10, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(0), 0, 14, 1))

        a.ListaDisciplinasMatricula(0).ClassificacaoFinal = 14
        a.ListaDisciplinasMatricula(0).FK_Situacao = 7
        ' Situation 7 and grade 14 for subject 1 are expected to reach the module of period 3 and
        ' the record subject's final grade.
        Call New MatriculaService().ActualizaHabilitacoes(c.AlunoA, HabDoAluno(c.AlunoA), a.ListaDisciplinasMatricula, 14, "M4-secretaria")
        Assert.Equal(7, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(0), 0, 14, 3))
        Assert.Equal(14, CenarioMatricula.Valor("SELECT ClassificacaoFinal FROM M_HabilitacoesRecorrenteDisciplinas WHERE FK_HabilitacoesRecorrente = @p0 AND FK_Disciplina = @p1", HabDoAluno(c.AlunoA), c.Disc(0)))
    End Sub

    ''' <summary>
    ''' Takes the first record of the student. The tests that call this have just one.
    ''' </summary>
    Private Shared Function HabDoAluno(aluno As Integer) As Integer
        Return CInt(CenarioMatricula.Valor("SELECT PK_HabilitacoesRecorrente FROM M_HabilitacoesRecorrente WHERE FK_Aluno = @p0", aluno))
    End Function

    ''' <summary>J51: a record built from the curriculum, read, graded, trimmed, extended and deleted.</summary>
    <Fact>
    Public Sub J51_HabilitacoesDoAluno()
        Dim c As New CenarioMatricula()
        Dim srv As New HabilitacoesServiceNew
        ' Builds records from the official course for both students, so that the deletion at the
        ' end can show that only Beatriz's is removed.
        srv.CriaCurriculoNasHabilitacoes(c.Oficial, c.AlunoA)
        srv.CriaCurriculoNasHabilitacoes(c.Oficial, c.AlunoB)

        Assert.Contains(srv.DaCurriculosParaHabilitacoes(), Function(x) x.Pk_Curso = c.Oficial)
        Dim hab = srv.DaListaHabilitacoesDoAluno(c.AlunoA).Single()
        Assert.Equal("M4-Curso oficial", hab.NomeCurso)
        ' 3 modules for subject 1 (one distribution) and 6 for subject 2 (two).
        Assert.Equal({3, 6}, hab.ListaDisciplinasHabilitacao.Select(Function(d) d.ListaModulos.Count).ToArray())

        Dim modulo = hab.ListaDisciplinasHabilitacao(0).ListaModulos(0)
        modulo.Nota = 15 : modulo.DataNota = New Date(2025, 1, 20) : modulo.FK_Situacao = 6
        ' Modules, subjects and the record are each saved by their own call, and the read-back
        ' below checks all three levels.
        srv.GuardaModulos(New List(Of DTOHabilitacaoDisciplinaModulo) From {modulo}, "M4-secretaria")
        hab.ListaDisciplinasHabilitacao(0).ClassificacaoFinal = 15
        srv.GuardaDisciplinas(hab.ListaDisciplinasHabilitacao, "M4-secretaria")
        hab.MediaCurso = 15.5D : hab.TermoLivro = "M4-L1" : hab.AnoLectivoConclusao = c.Ano
        srv.GuardaHabilitacao(hab, "M4-secretaria")
        Dim lida = srv.DaHabilitacaoDoAluno(hab.PK_HabilitacoesRecorrente)
        Assert.Equal(15.5D, lida.MediaCurso)
        Assert.Equal("M4-L1", lida.TermoLivro)
        Assert.Equal(15, lida.ListaDisciplinasHabilitacao(0).ClassificacaoFinal)
        Assert.Equal(15, lida.ListaDisciplinasHabilitacao(0).ListaModulos(0).Nota)

        ' The graded module is deleted, leaving 2 of subject 1's 3.
        srv.ApagaModulo(modulo.PK_HabilitacaoDisciplinaModulo, "M4-secretaria", "127.0.0.1")
        Assert.Equal(2, srv.DaHabilitacaoDoAluno(hab.PK_HabilitacoesRecorrente).ListaDisciplinasHabilitacao(0).ListaModulos.Count)

        ' Subject 2 is removed, so it becomes the only course subject outside the record.
        srv.RemoveDisciplinaHabilitacao(New List(Of DTOHabilitacaoDisciplina) From {lida.ListaDisciplinasHabilitacao(1)}, "M4-secretaria")
        lida = srv.DaHabilitacaoDoAluno(hab.PK_HabilitacoesRecorrente)
        Dim fora = srv.DaDisciplinasDoCursoForaHab(lida)
        Assert.Equal({c.Disc(1)}, fora.Select(Function(d) d.FK_Disciplina).ToArray())
        srv.GuardaEDevolveDisciplinasAdicionadas(lida, fora, "M4-secretaria")
        ' Subject 2 comes back with its 6 modules, but the module deleted from subject 1 is not
        ' restored: {2, 6}.
        Assert.Equal({2, 6}, srv.DaHabilitacaoDoAluno(hab.PK_HabilitacoesRecorrente).ListaDisciplinasHabilitacao.Select(Function(d) d.ListaModulos.Count).ToArray())

        ' A second scenario gives another official course. Its subject 2 is added to Beatriz's
        ' record as an outside subject.
        Dim outro As New CenarioMatricula()
        ' Only the subject key is filled in on the DTO. The test expects its 6 modules to come
        ' from the other course's curriculum.
        Dim extra = srv.AdicionaDisciplinasDeOutroCurso(hab.PK_HabilitacoesRecorrente, outro.Oficial, New List(Of DTODisciplinasMatriculaNew) From {New DTODisciplinasMatriculaNew(outro.Disc(1), 0, 0, 0, 0, Nothing, 0, "", 0, 1)})
        Assert.Equal(6, extra.Single().ListaModulos.Count)
        Assert.Equal(3, srv.DaListaHabilitacoesDoAluno(c.AlunoA).Single().ListaDisciplinasHabilitacao.Count)

        ' Only Beatriz's record is deleted; Alberto's is expected to stay.
        srv.ApagaCurriculo(hab.PK_HabilitacoesRecorrente, "M4-secretaria")
        Assert.Empty(srv.DaListaHabilitacoesDoAluno(c.AlunoA))
        Assert.Single(srv.DaListaHabilitacoesDoAluno(c.AlunoB))
    End Sub

    ''' <summary>J52: the batch builds one record per student from the year's enrolments, with the enrolment grades; a second run adds none.</summary>
    <Fact>
    Public Sub J52_CriaHabilitacoesDasMatriculasDoAno()
        ' Year 2402 is this test's own, so the batch sees only these two enrolments.
        Dim c As New CenarioMatricula(ano:=2402)
        For Each aluno As Integer In {c.AlunoA, c.AlunoB}
            Dim m = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno, EncarregadoEducacao) VALUES (@p0, 0)", aluno))
            ' Subject 1 has situation 6 and grade 12; subject 2 has situation 7 and grade 0. The
            ' record subjects are expected to take these grades.
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula, ClassificacaoFinal) VALUES (@p0, @p1, 6, 12), (@p0, @p2, 7, 0)", m, c.Turno1(0), c.Turno1(1))
        Next

        Call New AuxilioService().CriaHabilitacoesDisciplinas(c.Ano, "M4-secretaria")
        ' Run twice: Single() below fails if the second run added a record.
        Call New AuxilioService().CriaHabilitacoesDisciplinas(c.Ano, "M4-secretaria")

        For Each aluno As Integer In {c.AlunoA, c.AlunoB}
            Dim hab = New HabilitacoesServiceNew().DaListaHabilitacoesDoAluno(aluno).Single()
            ' The lines are on the copy's offers, but the record is expected on the official
            ' course.
            Assert.Equal(c.Oficial, hab.FK_Curso)
            Assert.Equal({12, 0}, hab.ListaDisciplinasHabilitacao.Select(Function(d) d.ClassificacaoFinal).ToArray())
            ' Subject 1's three modules take the line's situation 6.
            Assert.Equal({6, 6, 6}, hab.ListaDisciplinasHabilitacao(0).ListaModulos.Select(Function(x) x.FK_Situacao).ToArray())
        Next
    End Sub

    ''' <summary>J53: a student of class 38 has his course-3 record folded into his course-20 one (higher grades win, ungraded subjects dropped), then deleted.</summary>
    <Fact>
    Public Sub J53_UnificacaoJuntaHabilitacoesDoCurso3NasDoCurso20()
        Dim c As New CenarioMatricula()
        ' An offer of class 38 on subject 1's official curriculum row. The unification is expected
        ' to work on students enrolled in it.
        Dim oferta = CInt(Database.Exec("INSERT INTO M_OfertaCurricular (FK_Turma, FK_MatrizCurricular) VALUES (38, @p0)", c.MatrizOficial(0)))
        Dim turno = CInt(Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", oferta))
        Dim disc(3) As Integer
        For Each aluno As Integer In {c.AlunoA, c.AlunoB}
            Dim m = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", aluno))
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1)", m, turno)
            ' Both students get a course-20 record of subject 1 with final grade 10 and module
            ' grades 10, 0, 12.
            disc(If(aluno = c.AlunoA, 0, 1)) = Registo(aluno, 20, c.Disc(0), 10, {10, 0, 12})
        Next
        ' Each Registo call makes its own record, so Beatriz ends up with three course-3 records.
        ' This one has subject 1, final 14 and grades 14, 0, 11.
        Registo(c.AlunoA, 3, c.Disc(0), 14, {14, 0, 11})
        ' Subject 2 exists only in course 3, with a grade only on module 2.
        Registo(c.AlunoA, 3, c.Disc(1), 0, {0, 16, 0})
        ' A subject key distinct from both scenario subjects, with no grade anywhere. The test
        ' expects it and its module rows to be dropped.
        Dim semNotas = Registo(c.AlunoA, 3, c.Disc(1) + 1000000, 0, {0, 0, 0})
        ' Another student's source subject has module 2, which the kept one lacks; a student with no course-20 record is skipped.
        Dim alunoC = CenarioMatricula.Aluno("M4-Carla"), alunoD = CenarioMatricula.Aluno("M4-Duarte")
        For Each aluno As Integer In {alunoC, alunoD}
            ' The inner Exec's new enrolment key becomes the line's FK_Matricula.
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1)", Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", aluno), turno)
        Next
        ' Carla's course-20 subject has module 1 only, and her course-3 subject adds module 2 with
        ' grade 13. Duarte gets no records.
        Registo(alunoC, 20, c.Disc(0), 10, {10})
        Registo(alunoC, 3, c.Disc(0), 10, {0, 13})

        Call New AuxilioService().Unificacao()

        ' Beatriz is left with one record, on course 20.
        Dim hab = New HabilitacoesServiceNew().DaListaHabilitacoesDoAluno(c.AlunoA).Single()
        Assert.Equal(20, hab.FK_Curso)
        Assert.Equal({c.Disc(0), c.Disc(1)}, hab.ListaDisciplinasHabilitacao.Select(Function(d) d.FK_Disciplina).ToArray())
        ' Subject 1 takes the higher final grade, max(10, 14) = 14. Subject 2's is 0.
        Assert.Equal({14, 0}, hab.ListaDisciplinasHabilitacao.Select(Function(d) d.ClassificacaoFinal).ToArray())
        ' Module by module: max(10, 14) = 14, max(0, 0) = 0, max(12, 11) = 12.
        Assert.Equal({14, 0, 12}, hab.ListaDisciplinasHabilitacao(0).ListaModulos.Select(Function(x) x.Nota).ToArray())
        Assert.Equal({0, 16, 0}, hab.ListaDisciplinasHabilitacao(1).ListaModulos.Select(Function(x) x.Nota).ToArray())
        ' No subject row named 'M4-Disciplina' may be left without a record once the course-3
        ' records are deleted.
        Assert.Equal(0L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinas d LEFT" & CenarioMatricula.Hab & "WHERE h.PK_HabilitacoesRecorrente IS NULL AND d.NomeDisciplina = 'M4-Disciplina'"))
        Assert.Equal(0L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_HabilitacoesRecorrenteDisciplinasModulos WHERE FK_HabilitacoesRecorrenteDisciplinas = @p0", semNotas))
        ' Alberto has no course-3 record, so his grades are unchanged.
        Assert.Equal({10, 0, 12}, New HabilitacoesServiceNew().DaListaHabilitacoesDoAluno(c.AlunoB).Single().ListaDisciplinasHabilitacao(0).ListaModulos.Select(Function(x) x.Nota).ToArray())
        ' Carla's kept subject gains module 2 from course 3: {10, 13}.
        Assert.Equal({10, 13}, New HabilitacoesServiceNew().DaListaHabilitacoesDoAluno(alunoC).Single().ListaDisciplinasHabilitacao(0).ListaModulos.Select(Function(x) x.Nota).ToArray())
    End Sub

    ''' <summary>A qualification record with one subject whose modules 1..n carry the given grades.</summary>
    Private Shared Function Registo(aluno As Integer, curso As Integer, disc As Integer, final As Integer, notas As Integer()) As Integer
        ' Each call inserts a new record, even for the same student and course.
        Dim h = Database.Exec("INSERT INTO M_HabilitacoesRecorrente (FK_Aluno, FK_Curso) VALUES (@p0, @p1)", aluno, curso)
        Dim d = CInt(Database.Exec("INSERT INTO M_HabilitacoesRecorrenteDisciplinas (FK_HabilitacoesRecorrente, FK_Disciplina, FK_GrupoOpcaoDisciplina, FK_Componente, ClassificacaoFinal, NomeDisciplina) VALUES (@p0, @p1, 0, 1, @p2, 'M4-Disciplina')", h, disc, final))
        For i As Integer = 0 To notas.Length - 1
            ' Modules are numbered 1 to the array's length, and every module gets situation 6.
            ' Returns the subject row's key.
            Database.Exec("INSERT INTO M_HabilitacoesRecorrenteDisciplinasModulos (FK_HabilitacoesRecorrenteDisciplinas, FK_Modulo, Nota, FK_Situacao) VALUES (@p0, @p1, @p2, 6)", d, i + 1, notas(i))
        Next
        Return d
    End Function

    ''' <summary>J54: once the run-once marker is in the log, CallStuff returns at once and builds no record. The import itself:
    ''' Recupera builds the records of the students in M_Habilitacao that have none, Recupera2 those of every student and course
    ''' in the old model's module grades (*_tmp), each with its line's final grade and its modules' grades.</summary>
    <Fact>
    Public Sub J54_ImportaHabilitacoesDasTabelasTmpUmaSoVez()
        Dim c As New CenarioMatricula()
        ' Inserted before the log count below, so the count includes this row.
        Database.Exec("INSERT INTO M_Log (Assuntos, ProgressKey) VALUES ('M4-Importação', '0984d6fe-0490-42cb-9cff-69a92e03cc21')")
        ' The import reads every M_Habilitacao row: those that other tests left (enrolments of courses not in C_Curso) are taken out.
        Database.Exec("DELETE FROM M_Habilitacao")
        ' A: line of subject 1 (modules 1-3), in M_Habilitacao, module 2 by equivalence; B: line of subject 2 (modules 1-6), module 5.
        For Each n In {New Integer() {c.AlunoA, 0, 13, 2, 15, 1}, New Integer() {c.AlunoB, 1, 11, 5, 10, 0}}
            Dim m = Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", n(0))
            Dim linha = Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, ClassificacaoFinal) VALUES (@p0, @p1, @p2)", m, c.Turno1(n(1)), n(2))
            ' Only Beatriz's enrolment is in M_Habilitacao, so Recupera covers her and Alberto is
            ' left for Recupera2.
            If n(0) = c.AlunoA Then Database.Exec("INSERT INTO M_Habilitacao (FK_Matricula) VALUES (@p0)", m)
            Dim dm = Database.Exec("INSERT INTO M_DistribuicaoModulo_tmp (FK_ModuloCurricular) VALUES (@p0)", n(3))
            Database.Exec("INSERT INTO M_LinhaMatriculaModulo_tmp (FK_LinhaMatricula, FK_DistribuicaoModulo, Nota, DataNota, NotaPorEquivalencia) VALUES (@p0, @p1, @p2, '2025-01-10', @p3)", linha, dm, n(4), n(5))
        Next
        ' The log count before CallStuff, compared after it to show it wrote no log row.
        Dim logs = CenarioMatricula.Valor("SELECT COUNT(*) FROM M_Log")
        Dim srv As New RecuperacaoHabilitacoesServiceNew()

        srv.CallStuff("M4-secretaria")
        Assert.Equal(logs, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_Log"))
        Assert.Equal(0L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_HabilitacoesRecorrente WHERE FK_Aluno IN (@p0, @p1)", c.AlunoA, c.AlunoB))

        ' One "course:subject:final:module:grade:equivalence:date" string per module in situation
        ' 6, so a module that was not imported does not show.
        Dim importados = "SELECT CONCAT(h.FK_Curso, ':', d.FK_Disciplina, ':', d.ClassificacaoFinal, ':', m.FK_Modulo, ':', m.Nota, ':', m.NotaEquivalencia, ':', DATE(m.DataNota))" &
            " FROM M_HabilitacoesRecorrenteDisciplinasModulos m" & CenarioMatricula.ModHab & "WHERE h.FK_Aluno = @p0 AND m.FK_Situacao = 6"
        srv.Recupera("M4-secretaria")
        ' The record is on the copy, the course of the class's offers, with the line's 13 and
        ' module 2's grade 15 by equivalence.
        Assert.Equal({c.Copia & ":" & c.Disc(0) & ":13:2:15:1:2025-01-10"}, CenarioMatricula.Coluna(importados, c.AlunoA))
        Assert.Empty(CenarioMatricula.Coluna(importados, c.AlunoB))
        srv.Recupera2("M4-secretaria")
        Assert.Equal({c.Copia & ":" & c.Disc(1) & ":11:5:10:0:2025-01-10"}, CenarioMatricula.Coluna(importados, c.AlunoB))
        ' Each student has exactly one record after both runs.
        Assert.Equal(2L, CenarioMatricula.Valor("SELECT COUNT(*) FROM M_HabilitacoesRecorrente WHERE FK_Aluno IN (@p0, @p1)", c.AlunoA, c.AlunoB))
    End Sub

    ''' <summary>J43 rules: only situations 6 and 7 give lines and record subjects; a subject added later gets its modules from the
    ''' course's distributions with the year's block in the line's situation; the record's grade is only ever raised.</summary>
    <Fact>
    Public Sub CriaMatriculaNaTurma_SoSituacoes6e7ContamENotaDasHabilitacoesSoSobe()
        Dim c As New CenarioMatricula()
        Dim srv As New MatriculaService
        Dim discs = srv.ConverteDisciplinasTurmaParaMatricula(c.TurmaDTO, c.AlunoA, c.Ano)
        discs(0).FK_Situacao = 6 : discs(0).ClassificacaoFinal = 12
        ' Situation 1 is neither 6 nor 7, so subject 2 is expected to get no line and no record
        ' subject.
        discs(1).FK_Situacao = 1
        Dim a = srv.CriaMatriculaNaTurma(c.TurmaDTO, c.AlunoA, discs, Nothing, "M4-secretaria")
        Dim linhas = "SELECT COUNT(*) FROM M_LinhaMatricula WHERE FK_Matricula = @p0"
        Dim final = "SELECT d.ClassificacaoFinal FROM M_HabilitacoesRecorrenteDisciplinas d" & CenarioMatricula.Hab & "WHERE h.FK_Aluno = @p0 AND d.FK_Disciplina = @p1"
        Assert.Equal(1L, CenarioMatricula.Valor(linhas, a.PK_Matricula))
        Assert.Equal(12, CenarioMatricula.Valor(final, c.AlunoA, c.Disc(0)))
        Assert.Empty(Database.Query(final, c.AlunoA, c.Disc(1)).Rows)

        ' The same enrolment is saved again with grade 9 and then 15, each time reread with
        ' DaMatriculasAluno.
        For Each nota As Integer In {9, 15}
            Dim novas = srv.ConverteDisciplinasTurmaParaMatricula(c.TurmaDTO, c.AlunoA, c.Ano)
            novas(0).FK_Situacao = 6 : novas(0).ClassificacaoFinal = nota
            novas(1).FK_Situacao = 7 : novas(1).ClassificacaoFinal = 11
            srv.CriaMatriculaNaTurma(c.TurmaDTO, c.AlunoA, novas, srv.DaMatriculasAluno(a.PK_Matricula), "M4-secretaria")
            ' Grade 9 leaves the stored 12 in place, and grade 15 replaces it.
            Assert.Equal(If(nota = 9, 12, 15), CenarioMatricula.Valor(final, c.AlunoA, c.Disc(0)))
        Next
        ' Subject 2 now has a line, since 7 is a counting situation.
        Assert.Equal(2L, CenarioMatricula.Valor(linhas, a.PK_Matricula))
        Assert.Equal(11, CenarioMatricula.Valor(final, c.AlunoA, c.Disc(1)))
        ' In a 10th-year class, subject 2's year-10 block (modules 1-3) takes the line's situation
        ' 7, and modules 4-6 stay at 0.
        Assert.Equal({"1:7", "2:7", "3:7", "4:0", "5:0", "6:0"}, CenarioMatricula.Coluna("SELECT CONCAT(m.FK_Modulo, ':', m.FK_Situacao) FROM M_HabilitacoesRecorrenteDisciplinasModulos m" & CenarioMatricula.ModHab & "WHERE h.FK_Aluno = @p0 AND d.FK_Disciplina = @p1 ORDER BY m.FK_Modulo", c.AlunoA, c.Disc(1)))
    End Sub

    ''' <summary>J43/J50 rule: in an 11th-year class (15) the enrolment marks the second block of a 6-module subject and the only block of a 3-module one.</summary>
    <Fact>
    Public Sub MatriculaNo11AnoMarcaOSegundoBlocoDeModulos()
        Dim c As New CenarioMatricula(fkAno:=15)
        c.Matricula(c.AlunoA)
        For periodo As Integer = 1 To 3
            ' Subject 1's only block shows up under year 15.
            Assert.Equal(6, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(0), 0, 15, periodo))
            Assert.Equal(6, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(1), 0, 15, periodo))
            ' Subject 2's year-14 block is left at 0.
            Assert.Equal(0, SituacaoModuloService.GetSitacao(c.AlunoA, c.Disc(1), 0, 14, periodo))
        Next
    End Sub

    ''' <summary>J48 rule: with no guardian this year, one from an earlier year is copied; with none at all, the student becomes his own guardian.</summary>
    <Fact>
    Public Sub TentaCriarEECopiaOdeAnosAnterioresOuUsaOProprioAluno()
        ' Beatriz is enrolled in 2417 through the helper, so she has a guardian from an earlier
        ' year. Alberto is not enrolled there.
        Dim antes As New CenarioMatricula(ano:=2417)
        Dim c As New CenarioMatricula(ano:=2418)
        Dim a = antes.Matricula(antes.AlunoA)
        ' The earlier guardian is renamed so that the copy can be told apart from a guardian made
        ' from the student.
        Database.Exec("UPDATE D_EncarregadoEducacao e JOIN M_Matricula m ON m.EncarregadoEducacao = e.PK_EncarregadoEducacao SET e.Nome = 'M4-Pai' WHERE m.PK_Matricula = @p0", a.PK_Matricula)
        Dim srv As New MatriculaService
        Dim nomes As New List(Of String)
        ' Only Alberto gets a parish, so only a guardian made from the student can carry a
        ' district.
        Dim distrito = CenarioMatricula.Freguesia(c.AlunoB)
        For Each aluno As Integer In {antes.AlunoA, c.AlunoB}
            Dim m = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno, EncarregadoEducacao) VALUES (@p0, 0)", aluno))
            ' Both enrolments get a line in the 2418 class, which places them in year 2418.
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1)", m, c.Turno1(0))
            Dim ee = srv.TentaCriarEE(m, c.Ano)
            ' The returned key is also expected on the enrolment.
            Assert.Equal(ee, CenarioMatricula.Valor("SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = @p0", m))
            nomes.Add(CenarioMatricula.Valor("SELECT CONCAT(Nome, ':', Tipo, ':', IFNULL(FK_Distrito, 0)) FROM D_EncarregadoEducacao WHERE PK_EncarregadoEducacao = @p0", ee).ToString)
        Next
        ' Beatriz gets the copied "M4-Pai" with Tipo 9 and no district (IFNULL gives 0). Alberto
        ' becomes his own guardian (Tipo 9) with the parish's district.
        Assert.Equal({"M4-Pai:9:0", "M4-Alberto:9:" & distrito}, nomes.ToArray())
    End Sub

    ''' <summary>J44 rules: an enrolment whose student is gone from the identification database is left out; the record's grade wins over the line's.</summary>
    <Fact>
    Public Sub DaMatriculasDaTurmaOmiteAlunoInexistenteEUsaNotaDasHabilitacoes()
        Dim c As New CenarioMatricula()
        Dim a = c.Matricula(c.AlunoA)
        Dim b = c.Matricula(c.AlunoB)
        ' Every line of Beatriz's enrolment gets grade 8.
        Database.Exec("UPDATE M_LinhaMatricula SET ClassificacaoFinal = 8 WHERE FK_Matricula = @p0", a.PK_Matricula)
        ' Subject 1's record grade is set to 17; subject 2's stays at the 0 the enrolment gave it.
        Database.Exec("UPDATE M_HabilitacoesRecorrenteDisciplinas d" & CenarioMatricula.Hab & "SET d.ClassificacaoFinal = 17 WHERE h.FK_Aluno = @p0 AND d.FK_Disciplina = @p1", c.AlunoA, c.Disc(0))
        Database.Exec("DELETE FROM I_IdentAluno WHERE PK_IdentAluno = @p0", c.AlunoB)

        Dim lista = New MatriculaService().DaMatriculasDaTurma(c.TurmaDTO)
        Assert.Equal({a.PK_Matricula}, lista.Select(Function(m) m.PK_Matricula).ToArray())
        ' The record grade is expected even when it is 0: subject 2 shows 0, not the line's 8.
        Assert.Equal({17, 0}, lista(0).ListaDisciplinasMatricula.Select(Function(d) d.ClassificacaoFinal).ToArray())
    End Sub

    ''' <summary>J49 rules: the father and the student's own guardian kinds; an enrolment that has a guardian is left alone.</summary>
    <Fact>
    Public Sub CriaEEPaiOuProprioSoNasMatriculasSemEEDoAno()
        Dim c As New CenarioMatricula(ano:=2403)
        Dim ms As New List(Of Integer)
        ' Guardians 0, 404999 and 0. The count before each insert picks the student (Beatriz,
        ' Beatriz, Alberto) and the offer (0, 1, 0).
        For Each ee As Integer In {0, 404999, 0}
            Dim m = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno, EncarregadoEducacao) VALUES (@p0, @p1)", If(ms.Count = 2, c.AlunoB, c.AlunoA), ee))
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1)", m, c.Turno1(ms.Count Mod 2))
            ms.Add(m)
        Next
        ' A student missing from the identification database gets no guardian of either kind.
        Dim semIdent = CInt(Database.Exec("INSERT INTO M_Matricula (FK_Aluno, EncarregadoEducacao) VALUES (404998, 0)"))
        Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno) VALUES (@p0, @p1)", semIdent, c.Turno1(0))
        ' The father run gives a guardian to the first and third enrolments, and the second keeps
        ' its own.
        Call New CriaEE().Run(c.Ano, CriaEE.TipoEE.pai)
        Assert.Equal(0, CenarioMatricula.Valor("SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = @p0", semIdent))
        ' The third enrolment is cleared again so that the student-own run has something to fill.
        Database.Exec("UPDATE M_Matricula SET EncarregadoEducacao = 0 WHERE PK_Matricula = @p0", ms(2))
        Call New CriaEE().Run(c.Ano, CriaEE.TipoEE.proprio)
        Assert.Equal(0, CenarioMatricula.Valor("SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = @p0", semIdent))

        Dim ee0 = Database.Query("SELECT e.Nome, e.Tipo FROM M_Matricula m JOIN D_EncarregadoEducacao e ON e.PK_EncarregadoEducacao = m.EncarregadoEducacao WHERE m.PK_Matricula IN (@p0, @p1) ORDER BY m.PK_Matricula", ms(0), ms(2)).Rows
        ' Ordered by enrolment key: Beatriz's father with Tipo 1, then Alberto himself with Tipo
        ' 9.
        Assert.Equal({"M4-Beatriz Pai:1", "M4-Alberto:9"}, ee0.Cast(Of DataRow).Select(Function(r) r("Nome") & ":" & r("Tipo")).ToArray())
        ' The enrolment that already had a guardian still points to it after both runs.
        Assert.Equal(404999, CenarioMatricula.Valor("SELECT EncarregadoEducacao FROM M_Matricula WHERE PK_Matricula = @p0", ms(1)))
    End Sub
End Class
