Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>
''' xUnit runs the tests of the "db" collection one after another, not in parallel, since they all
''' write to one shared database; each test keeps to its own id block (202100, 202110, …) and "T2-"
''' names, which the StartsWith filters below rely on to skip rows from elsewhere.
''' </summary>
<Collection("db")>
Public Class ProfessoresTests
    ''' <summary>Course, year name '10', class (year 2210 unless given) with two subjects (offer/shift ids id, id+1) and shift id+2 of the first.</summary>
    Private Shared Sub Cenario(id As Integer, Optional ano As Integer = 2210)
        ' Every name carries the id, so two scenarios built side by side (as in J29) never share a
        ' course or subject name.
        Curso(id, "T2-Curso" & id) : Disciplina(id, "T2-Alemão" & id) : Disciplina(id + 1, "T2-Grego" & id)
        ' Both matrix rows hang the two subjects on course id; the fourth argument runs 1, 2 and,
        ' in J27, 3 for a third subject.
        Matriz(id, id, id, 1) : Matriz(id + 1, id, id + 1, 2)
        ' The '10' designation is what later surfaces as the "(10)" in class names and Ano_Turma
        ' once NumeroOfertaCurso is set.
        Database.Exec("INSERT INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (@p0, '10')", id)
        ' The last argument is the year-name row just inserted; J29 passes the '9' row the same
        ' way for its second class.
        Turma(id, ano, "T2-P" & id, id)
        ' Offer id sits on class id for subject id, offer id+1 on the same class for the second
        ' subject.
        Oferta(id, id, id, 60) : Oferta(id + 1, id, id + 1, 60)
        ' A second shift, numbered 2, on the first subject's offer, so only that subject shows
        ' "(T1)"/"(T2)" labels later.
        Database.Exec("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (@p0, @p1, 2)", id + 2, id)
    End Sub

    ''' <summary>J26: teachers assigned to a class's shifts, listed in each way, and removed.</summary>
    <Fact>
    Public Sub J26_ProfessoresNaTurmaGuardaListaEApaga()
        ' Year 2210 by default: shifts 202100 (Alemão T1), 202101 (Grego) and 202102 (Alemão T2)
        ' in class 202100.
        Cenario(202100)
        Professor(202100, "T2-J26 Beatriz") : Professor(202101, "T2-J26 Alberto")
        Dim s As New ProfessorService()

        ' Beatriz takes Alemão shift 1 as active; the returned DTO carries the generated
        ' PK_ProfessorTurno used for removal at the end.
        Dim a = s.GuardaProfessorNaTurma(New DTOProfessorNaDisciplinaNew(202100, 202100, "", 1, 0, #9/1/2025#, #6/30/2026#, True))
        ' Alberto takes Alemão's second shift (202102), saved inactive, so ProfActivo reads False
        ' for it below.
        s.GuardaProfessorNaTurma(New DTOProfessorNaDisciplinaNew(202102, 202101, "", 2, 0, #9/1/2025#, #6/30/2026#, False))
        s.GuardaProfessorNaTurma(New DTOProfessorNaDisciplinaNew(202101, 202101, "", 1, 0, #9/1/2025#, #6/30/2026#, True))

        Assert.NotEqual(0, a.PK_ProfessorTurno)
        ' Listing by the Alemão offer returns both of its shifts but not Alberto's Grego row, and
        ' reports each row's active flag as saved.
        Assert.Equal({"1:T2-J26 Beatriz:True", "2:T2-J26 Alberto:False"}, s.DaListaProfessoresNaDisciplina(202100).OrderBy(Function(p) p.NumeroTurno).Select(Function(p) p.NumeroTurno & ":" & p.NomeProfessor & ":" & p.ProfActivo).ToArray())
        Assert.Equal({"1:T2-J26 Beatriz", "2:T2-J26 Alberto"}, s.DaListaProfessoresTurmaDisciplina(202100).OrderBy(Function(p) p.NumeroTurno).Select(Function(p) p.NumeroTurno & ":" & p.NomeProfessor).ToArray())
        ' Alberto holds two shifts in the class yet appears once, so this table has one row per
        ' teacher.
        Assert.Equal({"T2-J26 Alberto", "T2-J26 Beatriz"}, s.DaListaProfessoresTurma(202100).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Professor"))).OrderBy(Function(n) n).ToArray())
        ' There is no OrderBy here, so the exact match depends on the method returning names in
        ' alphabetical order; 201 is the school the helper teachers belong to.
        Assert.Equal({"T2-J26 Alberto", "T2-J26 Beatriz"}, s.DaListaProfessoresParaDisciplina(201).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nome"))).Where(Function(n) n.StartsWith("T2-J26")).ToArray())
        Assert.Equal({"T2-J26 Alberto", "T2-J26 Beatriz"}, New CursoService().DaListaProfessoresDoCurso(202100, 202100, 201).Values.OrderBy(Function(n) n).ToArray())
        ' All three ids are 202100, so both date reads must return exactly the dates saved with
        ' Beatriz's active assignment.
        Assert.Equal(#9/1/2025#, s.DaDataInicioProfessorActivo(202100, 202100, 202100))
        Assert.Equal(#6/30/2026#, s.DaDataTermoProfessorActivo(202100, 202100, 202100))
        ' Only Beatriz is on shift 202100 so far.
        Assert.False(s.VerificaTurnoTemMaisQueUmProfessor(202100))
        ' Adding Alberto to the same shift, even as inactive, is enough to make the check true, so
        ' inactive assignments count.
        ProfessorTurno(202100, 202100, 202101, False)
        Assert.True(s.VerificaTurnoTemMaisQueUmProfessor(202100))

        ' Beatriz is neither class director nor author of a summary in the class, so her
        ' assignment may be removed.
        Assert.True(s.VerificaSePodeApagarProfessor(a.PK_ProfessorTurno))
        s.ApagaProfessorTurma(a.PK_ProfessorTurno)
        ' Beatriz is gone; what remains under the Alemão offer is Alberto's shift-2 row and his
        ' inactive shift-1 row from above.
        Assert.Equal({"T2-J26 Alberto", "T2-J26 Alberto"}, s.DaListaProfessoresNaDisciplina(202100).Select(Function(p) p.NomeProfessor).ToArray())
    End Sub

    ''' <summary>A teacher who is the class director, or has a director's summary in the class, can't be taken off it.</summary>
    <Fact>
    Public Sub ProfessorDirectorOuComSumarioNaoSeApagaDaTurma()
        Cenario(202110)
        ' Three teachers, each on one shift of class 202110; the first argument is the assignment
        ' key later passed to VerificaSePodeApagarProfessor.
        ProfessorTurno(202110, 202110, 202110) : ProfessorTurno(202111, 202111, 202111) : ProfessorTurno(202112, 202112, 202112)
        Database.Exec("UPDATE M_Turma SET FK_ProfessorDirectorTurma = 202110 WHERE PK_Turma = 202110")
        ' The summary's AnoLectivo 2210 matches the class year set by Cenario.
        Database.Exec("INSERT INTO P_SumarioDTurmaDCurso (FK_Professor, FK_Turma, AnoLectivo, Sumario) VALUES (202111, 202110, 2210, 'T2-s')")
        Dim s As New ProfessorService()

        ' Only the third teacher, with neither a director role nor a summary, may be removed.
        Assert.Equal({False, False, True}, {s.VerificaSePodeApagarProfessor(202110), s.VerificaSePodeApagarProfessor(202111), s.VerificaSePodeApagarProfessor(202112)})
    End Sub

    ''' <summary>J28: a new teacher is saved with a login (the BI number) in role 'Pessoal Docente', listed, found by NIF, and soft-deleted.</summary>
    <Fact>
    Public Sub J28_GravaProfessorCriaLoginListaEApaga()
        ' Year 2211 keeps this class alone in that year, which the exact list at the end relies
        ' on.
        Cenario(202120, 2211)
        Dim s As New ProfessorService()
        ' The third argument is the NIF (checked by VerificaSeNIFDocenteExiste) and the eighth the
        ' BI; Carla has an empty login and password, Duarte supplies both and is marked external.
        Dim novos As New List(Of DTOProfessores) From {
            New DTOProfessores("T2-Carla Dias", "T2-C. Dias", "202120120", "carla@t2.pt", 201, 0, "210000000", "T2BI202120", "", "", False),
            New DTOProfessores("T2-Duarte Reis", "T2-D. Reis", "202120121", "duarte@t2.pt", 201, 0, "210000001", "T2BI202121", "t2duarte", "segredo", True)}

        Assert.True(s.GravaProfessor(novos))

        Dim meus = s.DaListaProfessores(201).Where(Function(p) p.Nome.StartsWith("T2-Carla") OrElse p.Nome.StartsWith("T2-Duarte")).OrderBy(Function(p) p.Nome).ToList()
        ' Sorting by name makes meus(0) Carla and meus(1) Duarte for the rest of the test.
        Assert.Equal({"T2BI202120", "T2BI202121"}, meus.Select(Function(p) p.NumBI).ToArray())
        Assert.True(meus(1).Professor_Externo)
        ' A live teacher of school 202 must not show up in school 201's list.
        Database.Exec("INSERT INTO D_Professor (PK_Professor, Nome, FK_Escola, Apagado) VALUES (202125, 'T2-Outra Escola', 202, 0)")
        Assert.DoesNotContain(s.DaListaProfessores(201), Function(p) p.Pk_Professor = 202125)
        Dim logins = Database.Query("SELECT Login, Password, Email FROM Utilizador WHERE Login IN ('T2BI202120', 't2duarte') ORDER BY Login").Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & ":" & r(2)).ToArray()
        ' Carla's empty login and password both become her BI number, Duarte keeps his own; both
        ' get the email given.
        Assert.Equal({"T2BI202120:T2BI202120:carla@t2.pt", "t2duarte:segredo:duarte@t2.pt"}, logins)
        Assert.Equal({"Pessoal Docente"}, Web.Security.Roles.GetRolesForUser("t2duarte"))
        Assert.Equal({"Pessoal Docente"}, Web.Security.Roles.GetRolesForUser("T2BI202120"))
        ' The link table ties Carla's teacher row to the login made for her.
        Dim ligacao = Database.Query("SELECT u.Login FROM D_LigacaoUtilizadorProfessor l JOIN Utilizador u ON u.PK_Utilizador = l.FK_Utilizador WHERE l.FK_Professor = @p0", meus(0).PK_Professor)
        Assert.Equal("T2BI202120", CStr(ligacao.Rows(0)(0)))
        Assert.True(s.VerificaSeNIFDocenteExiste("202120121"))
        Assert.False(s.VerificaSeNIFDocenteExiste("202120999"))

        ProfessorTurno(202120, 202120, meus(0).PK_Professor) : ProfessorTurno(202121, 202121, meus(1).PK_Professor)
        ' Both are now the only teachers in year 2211 for school 201, in name order.
        Assert.Equal({"T2-Carla Dias", "T2-Duarte Reis"}, s.DaListaProfessoresAnoLectivo(2211, 201).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Professor"))).ToArray())

        ' The delete hides Carla even from the unfiltered list, while Duarte stays.
        s.ApagaProfessor(meus(0).PK_Professor)
        Assert.DoesNotContain(s.DaListaProfessores(), Function(p) p.Pk_Professor = meus(0).PK_Professor)
        Assert.Contains(s.DaListaProfessores(), Function(p) p.Pk_Professor = meus(1).PK_Professor)

        ' Saving an existing teacher brings a deleted one back and creates no second login.
        meus(0).Nome = "T2-Carla Dias Reis"
        ' meus(0) already carries its PK_Professor, so saving updates that row rather than
        ' inserting a new one.
        s.GravaProfessor(New List(Of DTOProfessores) From {meus(0)})
        Assert.Equal("T2-Carla Dias Reis", s.DaListaProfessores().Single(Function(p) p.Pk_Professor = meus(0).PK_Professor).Nome)
        Assert.Equal(1, Database.Query("SELECT * FROM D_LigacaoUtilizadorProfessor WHERE FK_Professor = @p0", meus(0).PK_Professor).Rows.Count)
    End Sub

    ''' <summary>J29: a teacher's classes, subjects and director roles in a year.</summary>
    <Fact>
    Public Sub J29_TurmasDisciplinasECargosDoProfessor()
        ' Two classes in different years: class 202130 in 2212 and class 202140 in 2213, each with
        ' shifts id, id+1 and id+2.
        Cenario(202130, 2212) : Cenario(202140, 2213)
        Professor(202130, "T2-Gil")
        ' Gil is active on Alemão T1 of class 202130, inactive on its T2 shift (202132), and
        ' active on Grego of class 202140 (shift 202141).
        ProfessorTurno(202130, 202130, 202130) : ProfessorTurno(202131, 202132, 202130, False) : ProfessorTurno(202132, 202141, 202130)
        ' NumeroOfertaCurso = 1 supplies the leading "1" of "1(10)".
        Database.Exec("UPDATE M_Turma SET FK_ProfessorDirectorTurma = 202130, NumeroOfertaCurso = 1 WHERE PK_Turma = 202130")
        Database.Exec("UPDATE M_Turma SET FK_ProfessorDirectorCurso = 202130, NumeroOfertaCurso = 1 WHERE PK_Turma = 202140")
        Dim s As New ProfessorService()
        Dim nomes = Function(ds As DataSet, col As String) ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(col))).Distinct().OrderBy(Function(n) n).ToArray()

        ' Without a year, one entry per assignment comes back, so class 202130 appears twice;
        ' Ano_Turma ends with a space after "(10)".
        Assert.Equal({"202130:1(10) :2212", "202130:1(10) :2212", "202140:1(10) :2213"}, s.DaListaTurmasProfessor(202130).Select(Function(t) t.PK_Turma & ":" & t.Ano_Turma & ":" & t.Ano_Lectivo).ToArray())
        Assert.Equal({"1(10) T2-P202130"}, nomes(s.DaListaTurmasProfessor(202130, 2212), "Turma"))
        ' Only the active Alemão T1 row counts; the inactive T2 assignment drops out.
        Assert.Equal(1, s.DaListaTurmasProfessorActivo(202130, 2212).Tables(0).Rows.Count)
        Assert.Equal({"1(10) T2-P202130"}, nomes(s.DaListaTurmasDirectorTurma(202130, 2212), "Turma"))
        Assert.Equal({"1(10) T2-P202140"}, nomes(s.DaListaTurmasDirectorCurso(202130, 2213), "Turma"))
        ' All of Gil's shifts in the class appear, both labelled; the active list below keeps only
        ' T1 and drops the "(G)" suffix.
        Assert.Equal({"T2-Alemão202130 (T1) (G)", "T2-Alemão202130 (T2) (G)"}, nomes(s.DaListaDisciplinasProfessor(202130, 202130), "Disciplina"))
        Assert.Equal({"T2-Alemão202130 (T1)"}, nomes(s.DaListaDisciplinasProfessorActivo(202130, 202130), "Disciplina"))
        ' Changing only the last id to 202131, the Grego offer of the same class that Gil does not
        ' teach, turns the answer false.
        Assert.True(s.VerificaProfTemDisciplina(202130, 202130, 202130))
        Assert.False(s.VerificaProfTemDisciplina(202130, 202130, 202131))
        Assert.True(s.VerificaDisciplinaDoProfessor(202130, 202130))
        Assert.False(s.VerificaDisciplinaDoProfessor(202130, 202131))
        ' Class-director checks hold only in 2212 and course-director checks only in 2213,
        ' matching the two UPDATEs.
        Assert.Equal({True, False, True, False}, {s.VerificaProfessorDirectorTurma(2212, 202130, 201), s.VerificaProfessorDirectorTurma(2213, 202130, 201),
                                                  s.VerificaProfessorDirectorCurso(2213, 202130, 201), s.VerificaProfessorDirectorCurso(2212, 202130, 201)})
        Assert.Equal(1, s.DaListaCargosDoProfessor(2212, 202130, 201).Count)
        Assert.Equal(1, s.DaListaCargosDoProfessor(2213, 202130, 201).Count)
        ' True only in 2212, the year Gil directs a class.
        Assert.True(New EpocasRecuperacaoService().VerificaDT(202130, 2212))
        Assert.False(New EpocasRecuperacaoService().VerificaDT(202130, 2213))

        ' A year-9 class after the year-10 one gets no year prefix.
        Database.Exec("INSERT INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (202135, '9')")
        ' The new class has no NumeroOfertaCurso, and Gil is active on its Alemão offer.
        Turma(202135, 2212, "T2-P9", 202135) : Oferta(202135, 202135, 202130, 60) : ProfessorTurno(202135, 202135, 202130)
        Database.Exec("UPDATE M_Turma SET FK_ProfessorDirectorTurma = 202130 WHERE PK_Turma = 202135")
        Assert.Equal({"1(10) T2-P202130", "T2-P9"}, nomes(s.DaListaTurmasProfessor(202130, 2212), "Turma"))
        Assert.Equal({"1(10) T2-P202130", "T2-P9"}, nomes(s.DaListaTurmasProfessorActivo(202130, 2212), "Turma"))
        Assert.Equal({"1(10) T2-P202130", "T2-P9"}, nomes(s.DaListaTurmasDirectorTurma(202130, 2212), "Turma"))
        ' The same missing prefix leaves Ano_Turma empty for this class.
        Assert.Equal("", s.DaListaTurmasProfessor(202130).Single(Function(t) t.PK_Turma = 202135).Ano_Turma)
    End Sub

    ''' <summary>J27: chosen students' lines and the chosen subject's summaries move to the same subject in the other class.</summary>
    <Fact>
    Public Sub J27_FazMudancaPassaAlunosESumarios()
        Curso(202150, "T2-Mudança") : Disciplina(202150, "T2-TIC") : Disciplina(202151, "T2-Redes")
        Matriz(202150, 202150, 202150, 1) : Matriz(202151, 202150, 202151, 2)
        Turma(202150, 2214, "T2-De") : Turma(202151, 2214, "T2-Para")
        ' Offers: 202150 De/TIC, 202151 De/Redes, 202152 Para/TIC, 202153 Para/Redes.
        Oferta(202150, 202150, 202150, 30) : Oferta(202151, 202150, 202151, 30) : Oferta(202152, 202151, 202150, 30) : Oferta(202153, 202151, 202151, 30)
        Professor(202150, "T2-Hugo")
        ' Hugo holds all four offers, with assignment keys equal to the offer ids.
        For i = 0 To 3 : ProfessorTurno(202150 + i, 202150 + i, 202150) : Next
        ' A second active teacher on the source and target offers of T2-TIC.
        Professor(202154, "T2-Iva") : ProfessorTurno(202154, 202150, 202154) : ProfessorTurno(202155, 202152, 202154)
        ' Muda is enrolled on both De offers (TIC and Redes), Fica only on De/TIC.
        Aluno(202150, 202150, "T2-Muda", 1) : LinhaMatricula(202150, 202151) : Aluno(202151, 202150, "T2-Fica", 2)
        Dim sumario = "INSERT INTO P_ProfessorSumario (PK_ProfessorSumario, FK_Turma, FK_OfertaTurno, FK_Professor, FK_Disciplina, NumeroSumario, DescricaoSumario, DataSumario) VALUES (@p0, 202150, @p1, 202150, @p2, 1, 'T2-aula', '2025-10-01')"
        ' Hugo has one summary in class De on TIC (202150) and one on Redes (202151).
        Database.Exec(sumario, 202150, 202150, 202150) : Database.Exec(sumario, 202151, 202151, 202151)

        ' Moves Muda from De to Para, carrying over only the TIC summaries.
        Call New AuxilioService().FazMudanca(New List(Of Integer) From {202150}, 202150, 202151, New List(Of Integer) From {202150}, "t2user")

        Dim turnos = Function(m As Integer) Database.Query("SELECT FK_OfertaTurno FROM M_LinhaMatricula WHERE FK_Matricula = @p0 ORDER BY 1", m).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
        ' Both of Muda's lines move to the same subject's offer in Para (202150→202152,
        ' 202151→202153), even Redes, which was not in the subject list.
        Assert.Equal({202152, 202153}, turnos(202150))
        ' Fica was not in the student list, so her line stays put.
        Assert.Equal({202150}, turnos(202151))
        Dim sums = Database.Query("SELECT FK_Turma, FK_OfertaTurno, DescricaoSumario FROM P_ProfessorSumario WHERE FK_Professor = 202150 ORDER BY FK_OfertaTurno").Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & ":" & r(2)).ToArray()
        ' The TIC summary now points at Para and its offer 202152; the Redes summary stays in De.
        Assert.Equal({"202150:202151:T2-aula", "202151:202152:T2-aula"}, sums)
        Assert.Equal("t2user", CStr(Database.Query("SELECT CreatedBy FROM M_Log WHERE Assuntos = 'Mudança de Turma de:202150 para 202151'").Rows(0)(0)))
        Assert.Equal(1, Database.Query("SELECT * FROM P_ProfessorSumario WHERE FK_Turma = 202151").Rows.Count)

        ' A target offer with no teacher at all still takes the enrolment line.
        Disciplina(202152, "T2-SO") : Matriz(202152, 202150, 202152, 3) : Oferta(202154, 202150, 202152, 30) : Oferta(202155, 202151, 202152, 30)
        ProfessorTurno(202156, 202154, 202150) : Aluno(202152, 202154, "T2-Sem", 3)
        ' An empty subject list moves no summaries, yet the line still moves to 202155.
        Call New AuxilioService().FazMudanca(New List(Of Integer) From {202152}, 202150, 202151, New List(Of Integer), "t2user")
        Assert.Equal({202155}, turnos(202152))
    End Sub

    ''' <summary>J30: a teacher's shifts of the year with their hourly load, saved and read back.</summary>
    <Fact>
    Public Sub J30_CargaHorariaDocenteLeEGrava()
        ' Year 2215: shifts 202170 (Alemão T1), 202171 (Grego) and 202172 (Alemão T2), all given
        ' to Inês.
        Cenario(202170, 2215)
        Professor(202170, "T2-Inês")
        ProfessorTurno(202170, 202170, 202170) : ProfessorTurno(202171, 202171, 202170) : ProfessorTurno(202172, 202172, 202170)
        Dim c As New CursoService()

        Dim lista = c.DaRegistoCargaHorariaDocente(202170, 2215)
        ' Grego has one shift, so it carries no "(T…)" label, unlike Alemão's two.
        Assert.Equal({"T2-Alemão202170 (T1)", "T2-Alemão202170 (T2)", "T2-Grego202170"}, lista.Select(Function(l) l.Disciplina).OrderBy(Function(d) d).ToArray())
        ' Before anything is saved each row reads a load of 0.
        Assert.All(lista, Sub(l) Assert.Equal({"T2-P202170", "T2-Curso202170", "0"}, {l.Turma, l.Curso, CStr(l.Carga_Horaria)}))
        ' The load becomes the shift id minus 202160: 10, 11 and 12 for shifts 202170, 202171 and
        ' 202172.
        For Each l In lista : l.Carga_Horaria = l.FK_OfertaTurno - 202160 : Next
        c.GravaRegistoCargaHorariaDocente(lista)
        lista = c.DaRegistoCargaHorariaDocente(202170, 2215)
        Assert.Equal({10.0, 11.0, 12.0}, lista.Select(Function(l) l.Carga_Horaria).OrderBy(Function(x) x).ToArray())
        lista(0).Carga_Horaria = 20
        c.GravaRegistoCargaHorariaDocente(lista.Take(1).ToList())
        ' Saving one row again still leaves three stored rows, so a second save updates rather
        ' than adds.
        Assert.Equal(3, Database.Query("SELECT * FROM P_ProfessorCargaHoraria WHERE FK_Professor = 202170").Rows.Count)
        Assert.Contains(20.0, c.DaRegistoCargaHorariaDocente(202170, 2215).Select(Function(l) l.Carga_Horaria))
        ' No shifts in 2216, so the read for that year comes back empty.
        Assert.Empty(c.DaRegistoCargaHorariaDocente(202170, 2216))
    End Sub

    ''' <summary>J31: class agenda bookings saved, clash-checked, listed by month and day, and deleted.</summary>
    <Fact>
    Public Sub J31_AgendaDaTurmaGravaVerificaListaEApaga()
        Cenario(202180, 2216)
        Dim s As New ProfessorService()
        ' The third argument picks the subject offer (202180 Alemão here, 202181 Grego next); both
        ' bookings fall on 5 March, one hour each.
        s.GravaMarcacaoAgendaProfessor(New DTOAgendaProfessor(0, "", 202180, 202180, "T2-Teste", 202180, #3/5/2026#, "10:00", "11:00", Now))
        s.GravaMarcacaoAgendaProfessor(New DTOAgendaProfessor(0, "", 202181, 202180, "T2-Ficha", 202180, #3/5/2026#, "14:00", "15:00", Now))
        s.GravaMarcacaoAgendaProfessor(#3/20/2026#, 202180, 202181, 202180, 3)

        Dim dia = s.DaDadosAgendaProfessorDia(#3/5/2026#, 202180, 201, 2216)
        Assert.Equal({"T2-Alemão202180:T2-Teste:10:00", "T2-Grego202180:T2-Ficha:14:00"}, dia.Select(Function(a) a.Disciplina & ":" & a.Descricao & ":" & a.HoraInicio).ToArray())
        ' Two bookings on 5 March yield one day entry, formatted dd/MM/yyyy, alongside the 20
        ' March booking from the other overload.
        Assert.Equal({"05/03/2026", "20/03/2026"}, s.DalistaDiasMesAgendaProfessor(2026, 3, 202180).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Dia"))).ToArray())
        ' 10:00 clashes with the Alemão booking, 12:00 is free, and passing the booking's own key
        ' lets it keep its slot.
        Assert.False(s.VerificaPodeGravarAgendaProfessor(0, 202180, #3/5/2026#, "10:00", False))
        Assert.True(s.VerificaPodeGravarAgendaProfessor(0, 202180, #3/5/2026#, "12:00", False))
        Assert.True(s.VerificaPodeGravarAgendaProfessor(dia(0).Pk_ProfessorAgenda, 202180, #3/5/2026#, "10:00", False))
        ' With the final flag True and no hour, any booking on 5 March blocks the day, while 6
        ' March has none.
        Assert.False(s.VerificaPodeGravarAgendaProfessor(0, 202180, #3/5/2026#, "", True))
        Assert.True(s.VerificaPodeGravarAgendaProfessor(0, 202180, #3/6/2026#, "", True))

        s.ApagaMarcacaoAgendaProfessor(dia(0).Pk_ProfessorAgenda)
        Assert.Equal({"T2-Ficha"}, s.DaDadosAgendaProfessorDia(#3/5/2026#, 202180, 201, 2216).Select(Function(a) a.Descricao).ToArray())
    End Sub

    ''' <summary>J32: notifications sent to two teachers with an attachment, listed for sender and receiver, deleted on each side.</summary>
    <Fact>
    Public Sub J32_NotificacoesComAnexoListaEApaga()
        ' Three teachers with NIFs 202190190 to 202190192; 202190 sends to the other two.
        For Each p In {0, 1, 2} : Professor(202190 + p, "T2-Notif" & p, CStr(202190190 + p)) : Next
        Dim n As New NotificacoesService()
        ' One notification is created per dictionary entry, so two ids come back; ids(0) goes to
        ' 202191, whose listing below shows the attachment.
        Dim ids = n.GravaNotificacoes(New Dictionary(Of String, String) From {{"0#202191", "202190191"}, {"0#202192", "202190192"}}, "T2-Reunião", "Amanhã às 10h", 0, 202190, "202190190")
        Assert.Equal(2, ids.Count)
        Call New ImagensService().GravaDocumentosNotificacoes(ids(0), "T2-acta.pdf", {1, 2, 3})
        Dim anexo = New ImagensService().DaListaDocumentosNotificacoes(ids(0)).Single()
        Assert.Equal("T2-acta.pdf", anexo.NomeAnexo)
        Assert.Equal(New Byte() {1, 2, 3}, anexo.FicheiroAnexo)

        Dim recebidas = n.DaListaNotificacoesDoProfessor(202191).Single()
        ' "R" marks a received notification, and Fk_ProfessorPro holds the sender.
        Assert.Equal({"R", "202190"}, {recebidas.Tipo, CStr(recebidas.Fk_ProfessorPro)})
        Assert.Equal({"T2-Reunião:True"}, recebidas.Notificacoes.Select(Function(x) x.Assunto & ":" & x.Anexos).ToArray())
        Dim enviadas = n.DaListaNotificacoesDoProfessor(202190)
        ' The sender sees one "E" group per receiver, each with one notification.
        Assert.Equal({"E:202191:1", "E:202192:1"}, enviadas.Select(Function(e) e.Tipo & ":" & e.Fk_ProfessorPro & ":" & e.Notificacoes.Count).OrderBy(Function(x) x).ToArray())

        ' The receiver removes ids(0) and the sender removes ids(1), so each delete hides the
        ' notification only from that side.
        n.ApagaNotificacao(ids(0), 202191, "127.0.0.1", "t2user")
        n.ApagaNotificacao(ids(1), 202190, "127.0.0.1", "t2user")
        Assert.Empty(n.DaListaNotificacoesDoProfessor(202191))
        Assert.Equal({"E:202191"}, n.DaListaNotificacoesDoProfessor(202190).Select(Function(e) e.Tipo & ":" & e.Fk_ProfessorPro).ToArray())
        ' Receiver 202192 still sees ids(1) after the sender's delete.
        Assert.Single(n.DaListaNotificacoesDoProfessor(202192))
        ' Each of the two deletes writes a log row with the user and subject.
        Assert.Equal(2, Database.Query("SELECT * FROM P_NotificacaoApagadaProfessorLog WHERE Utilizador = 't2user' AND Assunto = 'T2-Reunião'").Rows.Count)
        Assert.Contains(n.DaListaProfessoresAlunosEProfissional(), Function(p) p.NomeProfessor = "T2-Notif1" AndAlso p.NIFProfessor = "202190191")
        ' The identification database's D_Professor is read through SqlClient.
        Assert.True(n.VerificaSeUsaGalmelioAlunos())
    End Sub
End Class
