Imports RecorrenteService.Services

''' <summary>Rows of courses, classes and teachers (ids 202000-202999, years 2201-2219, names "T2-").</summary>
Friend Module DadosTurmas
    ''' <summary>
    ''' Inserts a course at school 201 whose internal code is "C" followed by the id, so the
    ''' course-copy tests can look it up by that code (for example "C202010").
    ''' </summary>
    Sub Curso(id As Integer, nome As String, Optional oficial As Boolean = False)
        Database.Exec("INSERT INTO C_Curso (PK_Curso, Nome, CodigoInterno, FK_Escola, CursoOficial) VALUES (@p0, @p1, @p2, 201, @p3)", id, nome, "C" & id, oficial)
    End Sub
    ''' <summary>
    ''' Inserts a subject with the short code "D" followed by the id.
    ''' </summary>
    Sub Disciplina(id As Integer, nome As String)
        Database.Exec("INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso, Sigla) VALUES (@p0, @p1, @p2)", id, nome, "D" & id)
    End Sub
    ''' <summary>
    ''' Links a subject to a course as a matrix row with group 0, component 1, the given order and
    ''' active flag. MatrizOficial is not set here, so tests that need official rows update it
    ''' afterwards.
    ''' </summary>
    Sub Matriz(id As Integer, curso As Integer, disciplina As Integer, ordem As Integer, Optional ativo As Boolean = True)
        Database.Exec("INSERT INTO C_MatrizCurricular (PK_MatrizCurricular, FK_Curso, FK_Disciplina, FK_GrupoOpcaoDisciplinar, FK_ComponenteFormacao, Ordem, Ativo) VALUES (@p0, @p1, @p2, 0, 1, @p3, @p4)", id, curso, disciplina, ordem, ativo)
    End Sub
    ''' <summary>
    ''' Adds a per-year maximum load for one matrix row at school 201. A row may have several of
    ''' these, one per year, and the class tests expect the load chosen by the class's year.
    ''' </summary>
    Sub Distribuicao(id As Integer, matriz As Integer, ano As Integer, carga As Integer)
        Database.Exec("INSERT INTO C_DistribuicaoCurricular (PK_DistribuicaoCurricular, FK_MatrizCurricular, Ano, CargaHorariaMaxima, Ordem, FK_Escola) VALUES (@p0, @p1, @p2, @p3, 1, 201)", id, matriz, ano, carga)
    End Sub
    ''' <summary>
    ''' Inserts a class with no course column written; FK_Ano defaults to 10 unless a test passes
    ''' another value.
    ''' </summary>
    Sub Turma(id As Integer, ano As Integer, nome As String, Optional fkAno As Integer = 10)
        Database.Exec("INSERT INTO M_Turma (PK_Turma, AnoLectivo, Designacao, FK_Ano) VALUES (@p0, @p1, @p2, @p3)", id, ano, nome, fkAno)
    End Sub
    ''' <summary>An offer of the matrix row in the class, with shift id = offer id (number 1).</summary>
    Sub Oferta(id As Integer, turma As Integer, matriz As Integer, carga As Integer)
        ' Inserts the curricular offer of a matrix row in a class at school 201, with the given
        ' hours.
        Database.Exec("INSERT INTO M_OfertaCurricular (PK_OfertaCurricular, FK_Turma, FK_MatrizCurricular, CargaHoraria, FK_Escola, Ordem) VALUES (@p0, @p1, @p2, @p3, 201, 1)", id, turma, matriz, carga)
        ' The same parameter fills both keys, so the shift id equals the offer id. Tests rely on
        ' this when they pass an offer id where a shift is expected, as in ProfessorTurno and
        ' Aluno.
        Database.Exec("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (@p0, @p0, 1)", id)
    End Sub
    Sub Professor(id As Integer, nome As String, Optional nif As String = Nothing)
        ' NomeReduzido repeats the name, and a missing tax number goes in as a null parameter. The
        ' teacher is stored as not deleted.
        Database.Exec("INSERT INTO D_Professor (PK_Professor, Nome, NomeReduzido, NumeroContribuinte, FK_Escola, Apagado) VALUES (@p0, @p1, @p1, @p2, 201, 0)", id, nome, nif)
    End Sub
    Sub ProfessorTurno(id As Integer, turno As Integer, professor As Integer, Optional activo As Boolean = True)
        ' Links a teacher to a shift over a fixed period. An inactive link hides the teacher's
        ' name in class listings (J22), but it still blocks deletion of the class or subject.
        Database.Exec("INSERT INTO P_ProfessorTurno (PK_ProfessorTurno, FK_OfertaTurno, FK_Professor, Activo, Inicio, Fim) VALUES (@p0, @p1, @p2, @p3, '2025-09-01', '2026-06-30')", id, turno, professor, activo)
    End Sub
    ''' <summary>A student (IdentAluno id = enrolment id) enrolled with a line in the shift.</summary>
    Sub Aluno(id As Integer, turno As Integer, nome As String, ordem As Integer, Optional email As String = "")
        ' The process number is the id itself, which is why the J25 roster expects Processo to
        ' equal the student id.
        Database.Exec("INSERT INTO I_IdentAluno (PK_IdentAluno, Nome, NumeroProcesso, Email, Nascimento) VALUES (@p0, @p1, @p0, @p2, '2000-01-01')", id, nome, email)
        ' The enrolment reuses the student id as its own key and is active and in person.
        ' NumeroOrdemTurma is the roster order.
        Database.Exec("INSERT INTO M_Matricula (PK_Matricula, FK_Aluno, NumeroOrdemTurma, Presencial, MatriculaActiva) VALUES (@p0, @p0, @p1, 1, 1)", id, ordem)
        ' Every student gets one line in the given shift; further shifts are added with
        ' LinhaMatricula.
        LinhaMatricula(id, turno)
    End Sub
    Sub LinhaMatricula(matricula As Integer, turno As Integer)
        ' Adds an active enrolment line in a shift. J25 uses it to place one student in a second
        ' offer of the same class.
        Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, Activo) VALUES (@p0, @p1, 1)", matricula, turno)
    End Sub
End Module

''' <summary>
''' xUnit runs tests that share a collection one after another rather than in parallel. All these
''' tests write to one database, and their disjoint id ranges keep their rows apart.
''' </summary>
<Collection("db")>
Public Class TurmasTests
    ''' <summary>J22: classes, offers and teachers of two years; only the asked year's classes come back.</summary>
    <Fact>
    Public Sub J22_ListaTurmasDoAnoLectivoDaSoAsDoAnoComDisciplinas()
        ' Sets up two classes in 2201 and one in 2202. Class A offers Português (90) and
        ' Matemática (135), B offers Matemática (45), and C in 2202 offers Português (45).
        Curso(202000, "T2-Informática")
        Disciplina(202000, "T2-Português") : Disciplina(202001, "T2-Matemática")
        Matriz(202000, 202000, 202000, 1) : Matriz(202001, 202000, 202001, 2)
        Turma(202000, 2201, "T2-A") : Turma(202001, 2201, "T2-B", 11) : Turma(202002, 2202, "T2-C")
        Oferta(202000, 202000, 202000, 90) : Oferta(202001, 202000, 202001, 135)
        Oferta(202002, 202001, 202001, 45) : Oferta(202003, 202002, 202000, 45)
        Professor(202000, "T2-Ana") : Professor(202001, "T2-Rui")
        ' Ana is active on A's Português shift. Rui's link on A's Matemática is inactive, and his
        ' only active link is on class C of the other year.
        ProfessorTurno(202000, 202000, 202000) : ProfessorTurno(202001, 202001, 202001, False) : ProfessorTurno(202002, 202003, 202001)

        Dim turmas = New TurmaService().DaListaTurmasDoAnoLectivo(2201)

        ' Class C of 2202 is left out even though it shares the course and a teacher.
        Assert.Equal({"T2-A", "T2-B"}, turmas.Select(Function(t) t.Designacao).ToArray())
        Dim a = turmas(0)
        ' FK_Curso comes back as 202000 although the class row itself was inserted without a
        ' course.
        Assert.Equal({202000, 202000, 2201}, {a.PK_Turma, a.FK_Curso, a.AnoLetivo})
        Assert.Equal("T2-Informática", a.NomeCurso)
        Assert.Equal({"T2-Português", "T2-Matemática"}, a.ListaDisciplina.Select(Function(d) d.NomeDisciplina).ToArray())
        ' Matemática shows an empty teacher because Rui's only link to that shift is inactive; his
        ' active link to class C does not carry over.
        Assert.Equal({"T2-Ana", ""}, a.ListaDisciplina.Select(Function(d) d.NomeProfessor).ToArray())
        ' Loads are the offers' own hours, read back as doubles.
        Assert.Equal({90.0, 135.0}, a.ListaDisciplina.Select(Function(d) d.CargaHoraria).ToArray())
        ' Each offer has exactly the one shift that Oferta inserts.
        Assert.Equal({1, 1}, a.ListaDisciplina.Select(Function(d) d.Turnos).ToArray())
        ' Class B lists only its own offer.
        Assert.Equal({"T2-Matemática"}, turmas(1).ListaDisciplina.Select(Function(d) d.NomeDisciplina).ToArray())
        ' The auxiliary list is a DataTable whose "Value" column holds the designations of the
        ' year's classes.
        Assert.Equal({"T2-A", "T2-B"}, New AuxilioService().DaTurmaParaAuxilioMT(2201).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Value"))).ToArray())
    End Sub

    ''' <summary>J23: a new class gets an offer and a shift per active official matrix row of its year; renamed, directors set, deleted; a global class.</summary>
    <Fact>
    Public Sub J23_GuardaTurmaCriaOfertasRenomeiaDefineDirectoresEApaga()
        ' Three matrix rows are set up, with the third (Latim) inactive; all three are then made
        ' official.
        Curso(202050, "T2-Criar")
        Disciplina(202050, "T2-Filosofia") : Disciplina(202051, "T2-História") : Disciplina(202052, "T2-Latim")
        Matriz(202050, 202050, 202050, 1) : Matriz(202051, 202050, 202051, 2) : Matriz(202052, 202050, 202052, 3, False)
        Database.Exec("UPDATE C_MatrizCurricular SET MatrizOficial = 1 WHERE FK_Curso = 202050")
        ' Row 202050 has a year 1 load of 90. Row 202051 has year 1 at 60 and year 2 at 70. The
        ' inactive row 202052 has year 1 at 30.
        Distribuicao(202050, 202050, 1, 90) : Distribuicao(202051, 202051, 1, 60) : Distribuicao(202052, 202051, 2, 70) : Distribuicao(202053, 202052, 1, 30)
        Dim s As New TurmaService()

        ' Id 0 creates a class. The later assertions show the sixth argument as TGlobal and the
        ' seventh as ExportarMISI.
        s.GuardaTurma(0, 10, 202050, "T2-Nova", 2205, False, True)

        Dim t = s.DaListaTurmasDoAnoLectivo(2205).Single()
        Assert.Equal({"T2-Nova", "T2-Criar"}, {t.Designacao, t.NomeCurso})
        Assert.True(t.ExportarMISI)
        ' The inactive Latim row gets no offer. The other two take their year 1 loads (90 and 60),
        ' each with one shift.
        Assert.Equal({"T2-Filosofia:90:1", "T2-História:60:1"}, t.ListaDisciplina.Select(Function(d) d.NomeDisciplina & ":" & d.CargaHoraria & ":" & d.Turnos).ToArray())

        ' Passes the existing id with FK_Ano 11, course 0 and year 2206. The class is still found
        ' under 2205 with FK_Ano 10 afterwards, so only the name and the global flag are expected
        ' to change.
        s.GuardaTurma(t.PK_Turma, 11, 0, "T2-Renomeada", 2206, True, False)
        ' The arguments are class, director (DT), course director (DC), attendance value 3 and
        ' time slot 0; they come back as FK_DT, FK_DC and FK_DTAtendimento.
        s.GuardaDTeDCeAtendimento(t.PK_Turma, 202050, 202051, 3, 0)
        t = s.DaListaTurmasDoAnoLectivo(2205).Single()
        Assert.Equal({"T2-Renomeada", "10", "202050", "202051", "3"}, {t.Designacao, CStr(t.FK_Ano), CStr(t.FK_DT), CStr(t.FK_DC), CStr(t.FK_DTAtendimento)})
        Assert.True(t.TGlobal)
        ' Only the DT id passes the class-director check, and the DC id passes only the
        ' course-director check.
        Assert.True(s.VerificaDirectorTumaDaTurma(t.PK_Turma, 202050))
        Assert.False(s.VerificaDirectorTumaDaTurma(t.PK_Turma, 202051))
        Assert.True(s.VerificaDirectorCursoDaTurma(t.PK_Turma, 202051))

        ' Nothing is enrolled or assigned, so deletion is allowed, and it removes the class's
        ' offers too.
        Assert.True(s.VerificaPodeApagarTurma(t.PK_Turma))
        s.ApagaTurma(t.PK_Turma)
        Assert.Empty(s.DaListaTurmasDoAnoLectivo(2205))
        Assert.Equal(0, Database.Query("SELECT * FROM M_OfertaCurricular WHERE FK_Turma = @p0", t.PK_Turma).Rows.Count)

        ' A global class (11th year) keeps every active row, with no load where the row has no distribution for its year.
        s.GuardaTurma(0, 15, 202050, "T2-Global", 2205, True, False)
        t = s.DaListaTurmasDoAnoLectivo(2205).Single()
        Assert.Equal({"T2-Filosofia:0:1", "T2-História:70:1"}, t.ListaDisciplina.Select(Function(d) d.NomeDisciplina & ":" & d.CargaHoraria & ":" & d.Turnos).ToArray())
    End Sub

    ''' <summary>A class, or one of its subjects, with enrolled students or a teacher can't be deleted.</summary>
    <Fact>
    Public Sub TurmaOuDisciplinaComAlunosOuProfessorNaoSeApaga()
        ' Three classes each offer the same row. The first has an enrolled student, the second
        ' only an inactive teacher link, and the third nothing.
        Curso(202060, "T2-Bloqueio") : Disciplina(202060, "T2-EF") : Matriz(202060, 202060, 202060, 1)
        Turma(202060, 2207, "T2-Alunos") : Turma(202061, 2207, "T2-Prof") : Turma(202062, 2207, "T2-Vazia")
        Oferta(202060, 202060, 202060, 30) : Oferta(202061, 202061, 202060, 30) : Oferta(202062, 202062, 202060, 30)
        Aluno(202060, 202060, "T2-Aluno", 1) : ProfessorTurno(202060, 202061, 202060, False)
        Dim s As New TurmaService()

        ' Both the student and the inactive teacher link block deletion.
        Assert.Equal({False, False, True}, {s.VerificaPodeApagarTurma(202060), s.VerificaPodeApagarTurma(202061), s.VerificaPodeApagarTurma(202062)})
        ' Offer, shift and class ids coincide in this setup, so the same three numbers serve the
        ' subject check with the same outcome.
        Assert.Equal({False, False, True}, {s.VerificaSePodeApagarDisciplina(202060), s.VerificaSePodeApagarDisciplina(202061), s.VerificaSePodeApagarDisciplina(202062)})
    End Sub

    ''' <summary>J24: the course's missing subjects are offered and added to a class, shifts generated, subjects listed and removed.</summary>
    <Fact>
    Public Sub J24_DisciplinasDaTurmaAdicionaTurnosListaEApaga()
        ' All three rows have year 2 loads (50, 75, 100), and Gestão also has a year 1 load of 10.
        ' The class's FK_Ano 15 already has an offer of Economia only.
        Curso(202070, "T2-Disc")
        Disciplina(202070, "T2-Economia") : Disciplina(202071, "T2-Direito") : Disciplina(202072, "T2-Gestão")
        Matriz(202070, 202070, 202070, 1) : Matriz(202071, 202070, 202071, 2) : Matriz(202072, 202070, 202072, 3)
        Distribuicao(202070, 202070, 2, 50) : Distribuicao(202071, 202071, 2, 75) : Distribuicao(202072, 202072, 2, 100) : Distribuicao(202073, 202072, 1, 10)
        Turma(202070, 2208, "T2-D", 15) : Oferta(202070, 202070, 202070, 50)
        Dim s As New TurmaService()
        Dim tt = s.DaListaTurmasDoAnoLectivo(2208).Single()

        Dim novas = s.DaListaDisciplinasParaAddTurma(tt)
        ' The already offered Economia is excluded. The loads 75 and 100 come from the year 2
        ' distributions, not Gestão's year 1 value of 10.
        Assert.Equal({"T2-Direito:75", "T2-Gestão:100"}, novas.Select(Function(d) d.NomeDisciplina & ":" & d.CargaHoraria).ToArray())
        ' The course service's candidate list gives the same two subjects.
        Assert.Equal({202071, 202072}, New CursoServiceNew().DaListaDisciplinasParaAdicionarDoCurso(tt).Select(Function(d) d.FK_Disciplina).ToArray())
        s.GuardaDisciplinasNaTurma(tt, novas)
        ' Saving writes each new offer id back into the DTOs of the list passed in.
        Assert.All(novas, Sub(d) Assert.NotEqual(0, d.PK_OfertaCurricular))
        ' Saving the list again, its offers now stored, adds no second shift.
        s.GuardaDisciplinasNaTurma(tt, novas)
        ' DaNumerosTurnosDisciplina counts the shifts of one offer.
        Assert.Equal({1, 1}, novas.Select(Function(d) s.DaNumerosTurnosDisciplina(d.PK_OfertaCurricular)).ToArray())

        ' Expanding Direito to three shifts numbers them 1 to 3.
        s.GeraTurnosParaDisciplinas(novas(0), 3)
        Assert.Equal(3, s.DaNumerosTurnosDisciplina(novas(0).PK_OfertaCurricular))
        Assert.Equal({1, 2, 3}, s.DaTurnosDaDisciplina(novas(0).PK_OfertaCurricular).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Numero"))).OrderBy(Function(i) i).ToArray())
        ' Shrinking to one shift is allowed while no shift has a teacher.
        Assert.True(s.VerificaAlteracaoTurnos(novas(0), 1))
        ' DataTable.Select with the filter "Numero = 3" finds the key of the third shift, and a
        ' teacher is attached to it.
        ProfessorTurno(202070, CInt(s.DaTurnosDaDisciplina(novas(0).PK_OfertaCurricular).Select("Numero = 3")(0)("PK_OfertaTurno")), 202070)
        ' Shrinking to two would drop the shift that now has a teacher, so it is refused. Growing
        ' to four is still allowed.
        Assert.False(s.VerificaAlteracaoTurnos(novas(0), 2))
        Assert.True(s.VerificaAlteracaoTurnos(novas(0), 4))

        Dim lista = s.DaListaDisciplinasTurma(202070, 25)
        ' Traced with 25 per time: Economia 50/25 = 2, Direito 75/25 = 3, Gestão 100/25 = 4.
        ' Direito has the three generated shifts, and the others have one each.
        Assert.Equal({"T2-Economia:2:1", "T2-Direito:3:3", "T2-Gestão:4:1"}, lista.OrderBy(Function(d) d.IDDisciplina).Select(Function(d) d.NomeDisciplina & ":" & d.Tempos & ":" & d.NumeroTurnos).ToArray())
        Assert.Equal(3, New AuxilioService().DaListaDisciplinasDaTurma(202070).Rows.Count)
        ' Gestão's total for the class is 100/25 = 4 times.
        Assert.Equal(4.0, New CursoServiceNew().DaTotalTemposDisciplinaTurma(202070, 202072, 25, False, 201))

        ' Adds Gestão a second time outside the course. The class then holds two offers of that
        ' subject, and the returned list carries the new offer's id.
        Dim fora = s.GuardaDisciplinasNaTurmaForaDoCurso(tt, New List(Of DALDTOs.DTOMatrizDoCursoNew) From {New DALDTOs.DTOMatrizDoCursoNew(202072, 202070, 9, 30, 202072, 0, 0, Nothing, "T2-Gestão", 0)})
        Assert.Equal(2, s.DaListaTurmasDoAnoLectivo(2208).Single().ListaDisciplina.Where(Function(d) d.FK_Disciplina = 202072).Count())
        ' Inserts a configuration row for school 1 only when none exists, so reruns do not
        ' duplicate it. DUAL supplies the single row for the SELECT.
        Database.Exec("INSERT INTO D_Configuracao (FK_Escola, NumMinutosUmTempo, SumariosPorHoraInicioFim) SELECT 1, 45, 0 FROM DUAL WHERE NOT EXISTS (SELECT * FROM D_Configuracao WHERE FK_Escola = 1)")
        s.AlteraCargaHoraria(fora(0).PK_OfertaCurricular, 4)
        ' The expected hours are 4 times the service's minutes-per-time value, rounded half away
        ' from zero. The check therefore follows whatever that formula returns.
        Assert.Equal(CInt(Math.Round(4 * New UtilService().DaValorFormulaParaMinutosTempoLectivo(1), MidpointRounding.AwayFromZero)), CInt(Database.Query("SELECT CargaHoraria FROM M_OfertaCurricular WHERE PK_OfertaCurricular = @p0", fora(0).PK_OfertaCurricular).Rows(0)(0)))
        ' Removing the extra Gestão offer and then the course's own Gestão offer leaves Economia
        ' and Direito.
        s.ApagaDisciplinaDaTurma(fora(0).PK_OfertaCurricular)
        s.ApagaDisciplinaDaTurma(novas(1).PK_OfertaCurricular)
        Assert.Equal({202070, 202071}, s.DaListaTurmasDoAnoLectivo(2208).Single().ListaDisciplina.Select(Function(d) d.FK_Disciplina).ToArray())
    End Sub

    ''' <summary>J25: the class roster, the e-mail roster (only students with an address) and the class director's data.</summary>
    <Fact>
    Public Sub J25_AlunosDaTurmaEmailEDirectorDeTurma()
        ' Two offers of the same row are set up. Zé is order 2 and has an e-mail; Bia is order 1,
        ' has none, and is enrolled in both offers' shifts.
        Curso(202080, "T2-Rol") : Disciplina(202080, "T2-Psicologia") : Matriz(202080, 202080, 202080, 1)
        Turma(202080, 2209, "T2-R") : Oferta(202080, 202080, 202080, 30) : Oferta(202081, 202080, 202080, 30)
        Aluno(202080, 202080, "T2-Zé", 2, "ze@t2.pt") : Aluno(202081, 202080, "T2-Bia", 1) : LinhaMatricula(202081, 202081)
        Professor(202080, "T2-Director")
        ' Time slot 202080 runs from 10:00 to 10:50 and is referenced below as the director's
        ' attendance slot.
        Database.Exec("INSERT INTO D_AnoLectivoTempoLectivo (PK_AnoLectivoTempoLectivo, HoraInicio, HoraTermo) VALUES (202080, '10:00', '10:50')")
        Dim s As New TurmaService()
        ' Sets director 202080, no course director, attendance value 4 and slot 202080.
        s.GuardaDTeDCeAtendimento(202080, 202080, 0, 4, 202080)

        Dim alunos = s.DaListaAlunosTurma(202080)
        ' Bia's two enrolment lines still yield one roster entry, and Processo equals the student
        ' id. The test sorts by order number itself.
        Assert.Equal({"1:T2-Bia:202081", "2:T2-Zé:202080"}, alunos.OrderBy(Function(a) a.NumOrdem).Select(Function(a) a.NumOrdem & ":" & a.NomeAluno & ":" & a.Processo).ToArray())
        ' Bia's empty e-mail keeps her out, so only Zé is listed.
        Assert.Equal({"T2-Zé:ze@t2.pt"}, s.DaListaAlunosTurmaParaEmail(202080).Select(Function(a) a.NomeAluno & ":" & a.EmailAluno).ToArray())
        Assert.Equal(2, New AuxilioService().DaListaAlunos(202080).Rows.Count)
        ' The class is found from the enrolment through its shift lines.
        Assert.Equal(202080, s.DaIDTurmaPelaMatricula(202081))
        Dim dt = s.DaDadosDirectorTurma(202080).Single()
        ' Attendance value 4 is expected to read "quarta-feira", and the slot's hours are
        ' formatted as "start às end horas".
        Assert.Equal({"T2-Director", "quarta-feira", "10:00 às 10:50 horas"}, {dt.NomeDirectorTurma, dt.DiaSemanaTexto, dt.Horario})
        ' A director with no attendance day or time set.
        Turma(202082, 2209, "T2-S") : Database.Exec("UPDATE M_Turma SET FK_ProfessorDirectorTurma = 202080 WHERE PK_Turma = 202082")
        ' With no attendance value or slot, both texts come back empty rather than failing.
        Assert.Equal({"T2-Director", "", ""}, s.DaDadosDirectorTurma(202082).Select(Function(d) {d.NomeDirectorTurma, d.DiaSemanaTexto, d.Horario}).Single())
    End Sub
End Class

''' <summary>
''' Shares the "db" collection so these tests never run alongside the class tests on the same
''' database.
''' </summary>
<Collection("db")>
Public Class CursosTests
    ''' <summary>J19: an official course is copied with its matrix and distributions, listed, and deleted.</summary>
    <Fact>
    Public Sub J19_CriaCursoCopiaOficialListaEApaga()
        ' The official course has two rows: Física with one distribution (100) and Química with
        ' two (50, 60).
        Curso(202010, "T2-Oficial", True)
        Disciplina(202010, "T2-Física") : Disciplina(202011, "T2-Química")
        Matriz(202010, 202010, 202010, 1) : Matriz(202011, 202010, 202011, 2)
        Distribuicao(202010, 202010, 1, 100) : Distribuicao(202011, 202011, 1, 50) : Distribuicao(202012, 202011, 2, 60)
        Dim s As New CursoServiceNew()

        ' Copies the official course that has this internal code into a new course with a new id.
        Dim novo = s.CriaCurso("C202010")

        Assert.NotEqual(202010, novo.Pk_Curso)
        Dim c = s.DaListaCursos().Single(Function(x) x.PK_Curso = novo.Pk_Curso)
        Assert.Equal({"T2-Oficial", "C202010"}, {c.Nome, c.CodigoInterno})
        ' The copy keeps the name and code but is not official.
        Assert.False(c.CursoOficial)
        Assert.Equal({"T2-Física", "T2-Química"}, c.ListaMatriz.Select(Function(m) m.NomeDisciplina).ToArray())
        ' All three distributions are copied in the original order.
        Assert.Equal({100, 50, 60}, c.ListaMatriz.SelectMany(Function(m) m.ListaDistribuicao).Select(Function(d) d.CargaHoraria).ToArray())
        ' Counts module rows that belong to the copy's matrix rows, none of which Matriz creates.
        ' The test expects 18.
        Assert.Equal(18L, CLng(Database.Query("SELECT COUNT(*) FROM C_ModuloDisciplina d JOIN C_MatrizCurricular m ON m.PK_MatrizCurricular = d.FK_MatrizCurricular WHERE m.FK_Curso = @p0", novo.Pk_Curso).Rows(0)(0)))
        ' Looking up the code returns the original official course, not the copy.
        Assert.Equal(202010, s.DaCursoOficial("C202010").Pk_Curso)

        Assert.True(s.VerificaPodeApagarCurso(novo.Pk_Curso))
        s.ApagaCurso(novo.Pk_Curso)
        Assert.DoesNotContain(s.DaListaCursos(), Function(x) x.PK_Curso = novo.Pk_Curso)
        ' Deleting the course also removes its matrix rows.
        Assert.Equal(0, Database.Query("SELECT * FROM C_MatrizCurricular WHERE FK_Curso = @p0", novo.Pk_Curso).Rows.Count)

        ' CriaCursoNP is run only after the official course has a Cod_Me value.
        Database.Exec("UPDATE C_Curso SET Cod_Me = 202010 WHERE PK_Curso = 202010")
        Dim np = s.CriaCursoNP(0, s.DaListaDisciplinasCurso(202010), 202010)
        Dim cnp = s.DaListaCursos().Single(Function(x) x.PK_Curso = np.Pk_Curso)
        ' The new course gets a fixed name and keeps the official course's internal code.
        Assert.Equal({"Curso Não Presencial", "C202010"}, {cnp.Nome, cnp.CodigoInterno})
        ' The copy gives six distributions across its two rows, each with load 1.
        Assert.Equal({1, 1, 1, 1, 1, 1}, cnp.ListaMatriz.SelectMany(Function(m) m.ListaDistribuicao).Select(Function(d) d.CargaHoraria).ToArray())
        ' The available list includes the new non-official course and leaves out the official one.
        Assert.Contains(New TurmaService().DaListaCursosDisponiveis(), Function(x) x.Pk_Curso = np.Pk_Curso)
        Assert.DoesNotContain(New TurmaService().DaListaCursosDisponiveis(), Function(x) x.Pk_Curso = 202010)
        Assert.Contains(s.DaListaCursosOficiais(), Function(x) x.Pk_Curso = 202010)
    End Sub

    ''' <summary>A course or a subject of it that a class offers can't be deleted; the others can.</summary>
    <Fact>
    Public Sub CursoOuDisciplinaComOfertaNaoSePodeApagar()
        Curso(202020, "T2-Ofertado") : Curso(202021, "T2-Livre")
        Disciplina(202020, "T2-Inglês")
        ' Course 202020 has two rows of the same subject, course 202021 has one, and a class
        ' offers only row 202020.
        Matriz(202020, 202020, 202020, 1) : Matriz(202021, 202020, 202020, 2) : Matriz(202022, 202021, 202020, 1)
        Turma(202020, 2203, "T2-O") : Oferta(202020, 202020, 202020, 30)
        Dim s As New CursoServiceNew()

        Assert.False(s.VerificaPodeApagarCurso(202020))
        Assert.True(s.VerificaPodeApagarCurso(202021))
        Assert.False(s.VerificaSePodeApagarDisciplinaCurso(202020))
        ' Row 202021 has the same course and subject as the offered row but no offer itself, and
        ' course 202021 offers nothing. Either way, only the offered one is blocked.
        Assert.True(s.VerificaSePodeApagarDisciplinaCurso(202021))
        Assert.Equal(202020, s.DaCursoDaTurma(202020).Pk_Curso)
        ' An unknown class gives Nothing rather than an empty course.
        Assert.Null(s.DaCursoDaTurma(202999))
    End Sub

    ''' <summary>J20: a course's subjects, adding one from another course, its hours, and removing it.</summary>
    <Fact>
    Public Sub J20_DisciplinasDoCursoAdicionaGuardaCargaEApaga()
        Curso(202030, "T2-Matriz") : Curso(202031, "T2-Outro")
        Disciplina(202030, "T2-Artes") : Disciplina(202031, "T2-Música") : Disciplina(202032, "T2-Dança")
        ' Course 202030's rows have orders 4 and 7. Dança belongs only to course 202031.
        Matriz(202030, 202030, 202030, 4) : Matriz(202031, 202030, 202031, 7) : Matriz(202032, 202031, 202032, 1)
        Distribuicao(202030, 202030, 1, 80)
        Dim s As New CursoServiceNew()

        Assert.Equal({202030, 202031}, s.DaListaDisciplinasCurso(202030).Select(Function(d) d.Pk_Disciplina).OrderBy(Function(i) i).ToArray())
        Dim candidatas = s.DaListaDisciplinasParaAdicionarCurso(202030).Select(Function(d) d.Pk_Disciplina).ToList()
        ' Candidates come from outside the course, so Dança is listed and the course's own Artes
        ' is not.
        Assert.Contains(202032, candidatas)
        Assert.DoesNotContain(202030, candidatas)

        ' Key 0 marks the matrix row as new.
        Dim nova As New DALDTOs.DTOMatrizDoCursoNew(0, 202030, 0, 0, 202032, 0, 1, New List(Of DALDTOs.DTODistribuicaoDaMatrizNew) From {New DALDTOs.DTODistribuicaoDaMatrizNew(0, 0, 1, 3, 40)}, "T2-Dança", 0)
        s.GuardaNovasDisciplinasCurso(New List(Of DALDTOs.DTOMatrizDoCursoNew) From {nova})
        ' Saving writes the new row's key back into the DTO, and the query uses it to read the
        ' stored row.
        Dim m = Database.Query("SELECT Ordem, CargaHorariaTotal, MatrizOficial FROM C_MatrizCurricular WHERE PK_MatrizCurricular = @p0", nova.PK_MatrizCurricular).Rows(0)
        ' The stored row takes order 7, total 3 and no official flag.
        Assert.Equal({7.0, 3.0, 0.0}, {CDbl(m(0)), CDbl(m(1)), CDbl(m(2))})
        Assert.Equal(3, s.DaListaDisciplinasCurso(202030).Count)

        ' Passes existing keys, so the row total becomes 120 and the distribution's maximum
        ' becomes 90.
        s.GuardaCargaHorariaCurso(New List(Of DALDTOs.DTOMatrizDoCursoNew) From {New DALDTOs.DTOMatrizDoCursoNew(202030, 202030, 4, 120, 202030, 0, 0,
            New List(Of DALDTOs.DTODistribuicaoDaMatrizNew) From {New DALDTOs.DTODistribuicaoDaMatrizNew(202030, 202030, 1, 1, 90)}, "", 0)})
        Assert.Equal(120.0, CDbl(Database.Query("SELECT CargaHorariaTotal FROM C_MatrizCurricular WHERE PK_MatrizCurricular = 202030").Rows(0)(0)))
        Assert.Equal(90, CInt(Database.Query("SELECT CargaHorariaMaxima FROM C_DistribuicaoCurricular WHERE PK_DistribuicaoCurricular = 202030").Rows(0)(0)))

        ' Removing a matrix row also deletes its distributions.
        s.ApagaDisciplinaDoCurso(202030)
        Assert.Equal({202031, 202032}, s.DaListaDisciplinasCurso(202030).Select(Function(d) d.Pk_Disciplina).OrderBy(Function(i) i).ToArray())
        Assert.Equal(0, Database.Query("SELECT * FROM C_DistribuicaoCurricular WHERE FK_MatrizCurricular = 202030").Rows.Count)
    End Sub

    ''' <summary>J20: the other helpers over a course's matrix: the manager's hours and active flag, the qualification lists, the year check.</summary>
    <Fact>
    Public Sub J20_GestorDeDisciplinasEListasParaHabilitacoes()
        Curso(202090, "T2-Gestor")
        Disciplina(202090, "T2-Sociologia") : Disciplina(202091, "T2-Ética") : Disciplina(202092, "T2-Extra")
        Matriz(202090, 202090, 202090, 2) : Matriz(202091, 202090, 202091, 1) : Matriz(202092, 202090, 202092, 3)
        ' Only Sociologia and Ética are official; Extra is not.
        Database.Exec("UPDATE C_MatrizCurricular SET MatrizOficial = 1 WHERE PK_MatrizCurricular IN (202090, 202091)")
        ' Sociologia has year 1 at 40 and year 3 at 0. Ética has year 2 at 25.
        Distribuicao(202090, 202090, 1, 40) : Distribuicao(202091, 202090, 3, 0) : Distribuicao(202092, 202091, 2, 25)
        Dim g As New GestorDeDisciplinasCurso()

        Dim lista = g.GetDisciplinas(202090)
        ' Only official rows are listed. carga10, carga11 and carga12 follow distribution years 1,
        ' 2 and 3. A missing year shows "--", and so does Sociologia's year 3 load of 0.
        Assert.Equal({"T2-Ética:--:25:--", "T2-Sociologia:40:--:--"}, lista.Select(Function(d) d.disciplina & ":" & d.carga10 & ":" & d.carga11 & ":" & d.carga12).ToArray())
        ' Clears Sociologia's year 1 load, sets year 3 to 33 and marks the row inactive.
        lista(1).carga10 = "--" : lista(1).carga12 = "33" : lista(1).ativa = False
        g.SaveCargas(lista) : g.SaveAtivo(lista)
        lista = g.GetDisciplinas(202090)
        ' The inactive row is still listed, with its flag false.
        Assert.Equal({"T2-Ética:True", "T2-Sociologia:False"}, lista.Select(Function(d) d.disciplina & ":" & d.ativa).ToArray())
        Assert.Equal({"--", "--", "33"}, {lista(1).carga10, lista(1).carga11, lista(1).carga12})

        ' The qualification list also includes the non-official Extra row.
        Assert.Equal({202090, 202091, 202092}, New ConfigHabilitacaoService().ListaDisciplinasParaHabs(202090).Select(Function(m) m.IDDisciplina).OrderBy(Function(i) i).ToArray())
        Assert.Equal({"T2-Sociologia:2", "T2-Ética:1", "T2-Extra:3"}, New CursoServiceNew().DaListaDisciplinasParaHabilitacao(202090).Select(Function(d) d.NomeDisciplina & ":" & d.Ordem).ToArray())
        ' Inserts two qualification subject rows directly, and LoadHabilitacao is expected to
        ' return them in this order.
        Database.Exec("INSERT INTO M_HabilitacoesRecorrenteDisciplinas (FK_HabilitacoesRecorrente, FK_Disciplina, FK_GrupoOpcaoDisciplina, FK_Componente, NomeDisciplina) VALUES (202090, 202090, 0, 1, 'T2-Sociologia'), (202090, 202091, 0, 1, 'T2-Ética')")
        Assert.Equal({"T2-Sociologia", "T2-Ética"}, New ConfigHabilitacaoService().LoadHabilitacao(202090).Select(Function(m) m.Disciplina).ToArray())
        Dim r As New CursoRecorrenteService(202090)
        ' Ética is offered in year 2, where it has a distribution, but not in year 1.
        Assert.True(r.VerificaDisciplinaOferecidaNoAno(202091, 0, 0, 2))
        Assert.False(r.VerificaDisciplinaOferecidaNoAno(202091, 0, 0, 1))
        Assert.Contains(New CursoService().DaListaDisciplinas(), Function(d) d.Pk_Disciplina = 202092)
    End Sub

    ''' <summary>J21: ids and names resolved between class, course, offer, matrix and shift.</summary>
    <Fact>
    Public Sub J21_ResolveIdsENomes()
        ' A school-year name row 202040 designated "11" serves as the class's FK_Ano.
        Curso(202040, "T2-Ids")
        Disciplina(202040, "T2-Biologia") : Disciplina(202041, "T2-Geologia")
        Matriz(202040, 202040, 202040, 1) : Matriz(202041, 202040, 202041, 2)
        Database.Exec("INSERT INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (202040, '11')")
        Turma(202040, 2204, "T2-I", 202040)
        Oferta(202040, 202040, 202040, 30) : Oferta(202041, 202040, 202041, 30)
        ' Adds a second shift, numbered 2, to offer 202041, and Eva teaches both of that offer's
        ' shifts.
        Database.Exec("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (202042, 202041, 2)")
        Professor(202040, "T2-Eva")
        ProfessorTurno(202040, 202041, 202040) : ProfessorTurno(202041, 202042, 202040)
        Dim c As New CursoService()

        Assert.Equal(202040, c.DaIDCursoPelaTurma(202040))
        ' An unknown class gives 0 rather than failing.
        Assert.Equal(0, c.DaIDCursoPelaTurma(202999))
        Assert.Equal(202041, c.DaIDDisciplinaPelaOfertaCurricular(202041))
        Assert.Equal(202041, c.DaIDMatrizCurricularPelaOfertaCurricular(202041))
        ' Here the matrix row and the class both have id 202040.
        Assert.Equal(202040, c.DaIDOfertaCurricularPelaMatrizCurricular(202040, 202040))
        Assert.Equal(202041, c.DaIDMatrizCurricularPelaTurmaDisciplina(202040, 202041))
        Assert.False(c.VerificaDisciplinaTemTurno(202040))
        Assert.True(c.VerificaDisciplinaTemTurno(202042))
        ' Both shift ids of the Geologia offer are returned.
        Assert.Equal({202041, 202042}, c.DaListaIDOfertaTurnoDisciplinaComTurnos(202041, 202040, 202040).OrderBy(Function(i) i).ToArray())
        Assert.Equal(202040, New MISIService().DaIDCursoPelaTurma(202040))
        Dim t As New TurmaService()
        ' The name places the year row's designation "11" in parentheses before the class
        ' designation.
        Assert.Equal("2(11) T2-I", t.DaNomeDaTurma(202040))
        Assert.Equal(202040, t.DaFKAnoDaTurma(202040))
        ' The class's three shifts are returned: one each from Oferta plus the extra one.
        Assert.Equal({202040, 202041, 202042}, t.DaListaOfertasTurnoTurma(202040).OrderBy(Function(i) i).ToArray())
        ' These name lookups are shared (static) members called on UtilService itself.
        Assert.Equal("T2-Geologia", UtilService.DaNomeDisciplina(202041))
        Assert.Equal("T2-Eva", UtilService.DaNomeProfessor(202040))
    End Sub
End Class
