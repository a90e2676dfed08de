Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>
''' J33 to J41: lesson summaries, their checks, attachments, joint lessons, absences, director
''' summaries, behaviour records and minutes. Rows use school years 2301-2319, schools 301-319, names "S3-".
''' </summary>
<Collection("db")>
Public Class SumariosTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test's thread gets pt-PT. Strings such
    ''' as 05-10-2023 passed below, and dates in the listed text, are day first as that culture
    ''' reads and writes them.
    ''' </summary>
    Public Sub New()
        ' The web application ran under pt-PT; the fixture sets it only on the thread that built it.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pt-PT")
    End Sub

    ''' <summary>A class with two subjects (the first split in two shifts), two teachers and students.</summary>
    Private Class Turma
        ''' <summary>
        ''' Keys of the rows NovaTurma inserts. Oc is the first subject's offer, Ot1 and Ot2 are its
        ''' two shifts, and Ot3 is the second subject's only shift. Pt1 to Pt3 are the matching
        ''' teacher-shift rows, and Tempo1 and Tempo2 are the two periods.
        ''' </summary>
        Public Id, Prof, Prof2, Disc, Disc2, Oc, Ot1, Ot2, Ot3, Pt1, Pt2, Pt3, Tempo1, Tempo2 As Integer
        ''' <summary>
        ''' Parallel lists: index k holds student k+1's id, enrolment and enrolment line.
        ''' </summary>
        Public Alunos As New List(Of Integer), Matriculas As New List(Of Integer), Linhas As New List(Of Integer)
    End Class

    ''' <summary>
    ''' For an insert, Exec returns the new row's key; Id converts it to Integer.
    ''' </summary>
    Private Shared Function Id(sql As String, ParamArray v() As Object) As Integer
        Return CInt(Database.Exec(sql, v))
    End Function

    Private Shared Function NovaTurma(ano As Integer, nome As String, Optional prof As Integer = 0) As Turma
        ' INSERT IGNORE lets every call make sure year 14 exists without failing when a second
        ' class is built.
        Database.Exec("INSERT IGNORE INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (14, '10')")
        Dim t As New Turma
        ' A teacher key passed in is reused, so two classes can share a teacher, as the
        ' joint-lesson test needs. Otherwise a new teacher is created.
        t.Prof = If(prof <> 0, prof, Id("INSERT INTO D_Professor (Nome, NomeReduzido, Apagado) VALUES (@p0, @p0, 0)", "S3-Prof " & nome))
        t.Prof2 = Id("INSERT INTO D_Professor (Nome, NomeReduzido, Apagado) VALUES (@p0, @p0, 0)", "S3-Outro " & nome)
        ' The class's school year comes from the caller, and the classes' school years differ from
        ' test to test.
        t.Id = Id("INSERT INTO M_Turma (AnoLectivo, Designacao, FK_Ano) VALUES (@p0, @p1, 14)", ano, "S3-" & nome)
        ' Each class gets its own course at school 303. The course name's bracketed part matters
        ' to the joint-lesson naming check.
        Dim curso = Id("INSERT INTO C_Curso (Nome, FK_Escola) VALUES ('S3-Curso (CH)', 303)")
        t.Disc = Id("INSERT INTO C_Disciplina (NomeExtenso, Sigla) VALUES (@p0, 'S3M')", "S3-Matematica " & nome)
        t.Disc2 = Id("INSERT INTO C_Disciplina (NomeExtenso, Sigla) VALUES (@p0, 'S3P')", "S3-Portugues " & nome)
        Dim m1 = Id("INSERT INTO C_MatrizCurricular (FK_Curso, FK_Disciplina, FK_GrupoOpcaoDisciplinar, FK_ComponenteFormacao, Ordem) VALUES (@p0, @p1, 0, 0, 1)", curso, t.Disc)
        Dim m2 = Id("INSERT INTO C_MatrizCurricular (FK_Curso, FK_Disciplina, FK_GrupoOpcaoDisciplinar, FK_ComponenteFormacao, Ordem) VALUES (@p0, @p1, 0, 0, 2)", curso, t.Disc2)
        ' Offer order 1 for the first subject and 2 for the second. The menu test notes that the
        ' two shifts of one subject tie on this value.
        t.Oc = Id("INSERT INTO M_OfertaCurricular (FK_MatrizCurricular, FK_Turma, FK_Escola, Ordem) VALUES (@p0, @p1, 303, 1)", m1, t.Id)
        Dim oc2 = Id("INSERT INTO M_OfertaCurricular (FK_MatrizCurricular, FK_Turma, FK_Escola, Ordem) VALUES (@p0, @p1, 303, 2)", m2, t.Id)
        ' The first subject has shifts 1 and 2, and the second subject has only shift 1.
        t.Ot1 = Id("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", t.Oc)
        t.Ot2 = Id("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 2)", t.Oc)
        t.Ot3 = Id("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", oc2)
        ' Prof is active on both shifts of the first subject and Prof2 on the second subject's
        ' shift, all starting before any test date.
        t.Pt1 = Id("INSERT INTO P_ProfessorTurno (FK_OfertaTurno, FK_Professor, Activo, Inicio) VALUES (@p0, @p1, 1, '2023-09-15')", t.Ot1, t.Prof)
        t.Pt2 = Id("INSERT INTO P_ProfessorTurno (FK_OfertaTurno, FK_Professor, Activo, Inicio) VALUES (@p0, @p1, 1, '2023-09-15')", t.Ot2, t.Prof)
        t.Pt3 = Id("INSERT INTO P_ProfessorTurno (FK_OfertaTurno, FK_Professor, Activo, Inicio) VALUES (@p0, @p1, 1, '2023-09-15')", t.Ot3, t.Prof2)
        ' Both periods are stored under school year 0. Their times, 08:30-09:20 and 09:30-10:20,
        ' are the ones summaries and clash checks compare.
        t.Tempo1 = Id("INSERT INTO D_AnoLectivoTempoLectivo (FK_AnoLectivo, Tempo, HoraInicio, HoraTermo) VALUES (0, 1, '08:30', '09:20')")
        t.Tempo2 = Id("INSERT INTO D_AnoLectivoTempoLectivo (FK_AnoLectivo, Tempo, HoraInicio, HoraTermo) VALUES (0, 2, '09:30', '10:20')")
        Dim frequenta = Id("INSERT INTO D_SituacaoMatricula (Abreviatura) VALUES ('F')")
        Dim naoFreq = Id("INSERT INTO D_SituacaoMatricula (Abreviatura) VALUES ('NF')")
        ' Students 1 and 2 attend shift 1, student 3 shift 2 but no longer attends, student 4 is not presential.
        For i = 1 To 4
            Dim aluno = Id("INSERT INTO I_IdentAluno (Nome, NumeroProcesso, Nascimento) VALUES (@p0, @p1, '2005-03-01')", "S3-Aluno " & nome & i, 303000 + i)
            Dim mat = Id("INSERT INTO M_Matricula (FK_Aluno, NumeroOrdemTurma, Presencial) VALUES (@p0, @p1, @p2)", aluno, i, If(i = 4, 0, 1))
            ' Student 3 goes on shift 2 with the NF situation; every other student goes on shift 1
            ' with F. All four lines are active.
            t.Linhas.Add(Id("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula, Activo) VALUES (@p0, @p1, @p2, 1)", mat, If(i = 3, t.Ot2, t.Ot1), If(i = 3, naoFreq, frequenta)))
            t.Alunos.Add(aluno)
            t.Matriculas.Add(mat)
        Next
        Return t
    End Function

    Private Shared Function Sumario(t As Turma, dia As Date, tempo As Integer, numero As Integer, texto As String, Optional guid As String = "", Optional ot As Integer = 0) As Integer
        ' Key 0 saves a new summary by the class's first teacher, on shift 1 unless ot is given,
        ' with user 303001 and a fixed IP. It returns the summary's key. The times stay
        ' 08:30-09:20 even when a different period is passed.
        Return New ProfessorService().GavaSumarioProfessor(0, t.Prof, dia, tempo, t.Id, If(ot = 0, t.Ot1, ot), t.Disc, numero, texto, "08:30", "09:20", guid, 303001, "P", "10.0.0.1")
    End Function

    <Fact>
    Public Sub J33_WritesEditsAndDeletesASummaryWithItsLogs()
        Dim t = NovaTurma(2301, "J33")
        Dim ps As New ProfessorService()
        ' Two summaries on consecutive days, numbered 1 and 2.
        Dim id1 = Sumario(t, #10/5/2023#, t.Tempo1, 1, "S3-Equacoes")
        Dim id2 = Sumario(t, #10/6/2023#, t.Tempo1, 2, "S3-Funcoes")
        ' A nonzero key edits that summary: new period, text and times, saved by user 303002.
        ps.GavaSumarioProfessor(id1, t.Prof, #10/5/2023#, t.Tempo2, t.Id, t.Ot1, t.Disc, 1, "S3-Equacoes II", "09:30", "10:20", "", 303002, "A", "10.0.0.2")
        ps.AlteraDistribuicaoModuloDoSumario(id1, 303500)
        ' An unknown summary key updates no row, as the check that follows confirms.
        ps.AlteraDistribuicaoModuloDoSumario(303999, 303501)
        Assert.Equal(0, Database.Query("SELECT 1 FROM P_ProfessorSumario WHERE FK_DistribuicaoModulo = 303501").Rows.Count)

        Dim s = Database.Query("SELECT * FROM P_ProfessorSumario WHERE PK_ProfessorSumario = @p0", id1).Rows(0)
        Assert.Equal({"S3-Equacoes II", "09:30", CStr(t.Tempo2), "303500"}, {s("DescricaoSumario"), s("HoraInicio"), CStr(s("FK_TempoLectivo")), CStr(s("FK_DistribuicaoModulo"))})
        ' DataGravacao holds when the row was saved, not the lesson day.
        Assert.NotEqual(#10/5/2023#, CDate(s("DataGravacao")))
        ' Three log rows: one for each creation and one for the edit. A creation row has no
        ' initial date, and the edit row keeps the old text beside the new one.
        Dim logs = Database.Query("SELECT * FROM P_ProfessorSumarioLog WHERE FK_Sumario IN (@p0, @p1) ORDER BY PK_ProfessorSumarioLog", id1, id2)
        Assert.Equal(3, logs.Rows.Count)
        Assert.True(IsDBNull(logs.Rows(0)("DataSumarioInicial")))
        Assert.Equal("S3-Equacoes", logs.Rows(2)("DescricaoInicial"))
        Assert.Equal("S3-Equacoes II", logs.Rows(2)("Descricao"))
        Assert.Equal(303002, CInt(logs.Rows(2)("FK_Utilizador")))

        ' A document attached to the second summary lets the test check that deleting the summary
        ' removes it too.
        Dim doc = New ImagensService().GravaDocumentoSumario(0, id2, "S3-a.pdf", "S3", {1, 2})
        Dim id3 = Sumario(t, #10/9/2023#, t.Tempo1, 3, "S3-Limites")
        ' The delete covers the school year's date range. The removed summary is copied to the
        ' deleted-summaries table along with the deleting user.
        ps.ApagaSumarioWeb(id2, #9/1/2023#, #6/30/2024#, 303003, "P", "10.0.0.3")
        ' The summaries left are numbered again in date order (GravaNumeracaoSumarios, through SqlClient).
        Assert.Equal(2, CInt(Database.Query("SELECT NumeroSumario FROM P_ProfessorSumario WHERE PK_ProfessorSumario = @p0", id3).Rows(0)(0)))
        Assert.Equal(0, Database.Query("SELECT 1 FROM P_ProfessorSumario WHERE PK_ProfessorSumario = @p0", id2).Rows.Count)
        Assert.Equal(0, Database.Query("SELECT 1 FROM I_DocumentosSumariosRecorrente WHERE PK_DocumentoSumarioProfissional = @p0", doc).Rows.Count)
        Dim apagado = Database.Query("SELECT * FROM P_ProfessorSumarioApagados WHERE FK_Sumario = @p0", id2).Rows(0)
        Assert.Equal({"S3-Funcoes", "2", "303003"}, {apagado("Descricao"), CStr(apagado("NumeroSumario")), CStr(apagado("FK_Utilizador"))})
    End Sub

    <Fact>
    Public Sub J34_OnlyAnActiveTeacherOfTheSubjectAndShiftMaySummarise()
        Dim t = NovaTurma(2302, "J34")
        Dim ps As New ProfessorService()
        Dim idSum = Sumario(t, #10/5/2023#, t.Tempo1, 1, "S3-x")
        ' With shift 0, Prof is allowed for the subject, since he teaches both of its shifts.
        Assert.True(ps.VerificaProfessorPodeFazerSumarioDisciplina(t.Prof, t.Id, t.Disc, 0, 0))
        Assert.True(ps.VerificaProfessorPodeFazerSumarioDisciplina(t.Prof, t.Id, t.Disc, t.Ot2, idSum))
        ' Ot3 belongs to the other subject, so Prof is refused for it.
        Assert.False(ps.VerificaProfessorPodeFazerSumarioDisciplina(t.Prof, t.Id, t.Disc, t.Ot3, 0))
        ' Prof2 teaches only the second subject and is refused for the first.
        Assert.False(ps.VerificaProfessorPodeFazerSumarioDisciplina(t.Prof2, t.Id, t.Disc, 0, 0))
        ' Prof2 is refused even for his own subject when the summary key given is one that Prof
        ' wrote.
        Assert.False(ps.VerificaProfessorPodeFazerSumarioDisciplina(t.Prof2, t.Id, t.Disc2, 0, idSum))
        ' A zero period is refused before the timetable is read.
        Assert.False(ps.VerificaProfessorPodeFazerSumarioPeloHorario("05-10-2023", 0, t.Prof, t.Ot1, t.Id, t.Disc))
        ' The timetable has shift 1 in periods 1 and 2 on 5 Oct, the subject without a shift in period 1 on 6 Oct;
        ' these checks read it (and the summaries) through SqlClient.
        Database.Exec("INSERT INTO M_HorarioDatas (Data, FK_OfertaCurricular, FK_OfertaTurno, FK_Turma, TempoLectivo) VALUES ('2023-10-05', @p0, @p1, @p2, 2), ('2023-10-05', @p0, @p1, @p2, 1), ('2023-10-06', @p0, 0, @p2, 1)", t.Oc, t.Ot1, t.Id)
        ' Shift 1 in period 1 on the first day passes, and shift 2 has no timetable slot. On the
        ' second day the timetable row has shift 0, so only the call with shift 0 passes.
        Assert.Equal({True, False, False, True}, {ps.VerificaProfessorPodeFazerSumarioPeloHorario("05-10-2023", t.Tempo1, t.Prof, t.Ot1, t.Id, t.Disc),
                                                  ps.VerificaProfessorPodeFazerSumarioPeloHorario("05-10-2023", t.Tempo1, t.Prof, t.Ot2, t.Id, t.Disc),
                                                  ps.VerificaProfessorPodeFazerSumarioPeloHorario("06-10-2023", t.Tempo1, t.Prof, t.Ot1, t.Id, t.Disc),
                                                  ps.VerificaProfessorPodeFazerSumarioPeloHorario("06-10-2023", t.Tempo1, t.Prof, 0, t.Id, t.Disc)})
        ' Sorted because the method does not fix the order; both timetable periods of shift 1 come
        ' back.
        Assert.Equal({1, 2}, ps.DaListaTemposLivresSumarioPeloHorario("05-10-2023", t.Prof, t.Ot1, t.Id, t.Disc).OrderBy(Function(x) x).ToArray())
        Assert.Equal({1}, ps.DaListaTemposLivresSumarioPeloHorario("06-10-2023", t.Prof, 0, t.Id, t.Disc))
        ' Shift 2 has no timetable rows, so no free periods.
        Assert.Empty(ps.DaListaTemposLivresSumarioPeloHorario("05-10-2023", t.Prof, t.Ot2, t.Id, t.Disc))
        ' Ties idSum to distribution 303400 for the save checks that follow.
        ps.AlteraDistribuicaoModuloDoSumario(idSum, 303400)
        ' A summary with the same day, period and distribution blocks saving, whatever the time
        ' part of the date. A different period is allowed, and so is the same period with an end
        ' time that differs from the stored one.
        Assert.Equal({False, True, True}, {ps.VerificaPodeGravarSumario(#10/5/2023 10:00:00 AM#, t.Id, t.Disc, t.Ot1, t.Tempo1, 303400),
                                           ps.VerificaPodeGravarSumario(#10/5/2023#, t.Id, t.Disc, t.Ot1, t.Tempo2, 303400),
                                           ps.VerificaPodeGravarSumario(#10/5/2023#, t.Id, t.Disc, t.Ot1, t.Tempo1, 303400, "08:30", "09:30")})
        ' Matching the stored start and end times exactly is refused.
        Assert.False(ps.VerificaPodeGravarSumario(#10/5/2023#, t.Id, t.Disc, t.Ot1, t.Tempo1, 303400, "08:30", "09:20"))
        ' The answer names the subject whose summary holds the slot and is empty when nothing
        ' clashes. Asking for the second subject in period 1 still names the first subject, while
        ' shift 2 of the first subject gives empty.
        Assert.Equal({"S3-Matematica J34", "", "S3-Matematica J34", ""}, {ps.VerificaJaExisteSumarioTurma_Disciplina_Dia_Tempo(#10/5/2023#, t.Id, t.Disc, t.Ot1, t.Tempo1),
            ps.VerificaJaExisteSumarioTurma_Disciplina_Dia_Tempo(#10/5/2023#, t.Id, t.Disc, t.Ot2, t.Tempo1), ps.VerificaJaExisteSumarioTurma_Disciplina_Dia_Tempo(#10/5/2023#, t.Id, t.Disc2, t.Ot3, t.Tempo1),
            ps.VerificaJaExisteSumarioTurma_Disciplina_Dia_Tempo(#10/5/2023#, t.Id, t.Disc2, t.Ot3, t.Tempo2)})
        Assert.Equal({True, False}, {ps.VerificaJaExisteSumarioTurma_Dia(#10/5/2023#, t.Id), ps.VerificaJaExisteSumarioTurma_Dia(#10/6/2023#, t.Id)})
        ' Deactivating Prof2's only teacher-shift row takes away his right to summarise the second
        ' subject.
        Database.Exec("UPDATE P_ProfessorTurno SET Activo = 0 WHERE PK_ProfessorTurno = @p0", t.Pt3)
        Assert.False(ps.VerificaProfessorPodeFazerSumarioDisciplina(t.Prof2, t.Id, t.Disc2, 0, 0))
    End Sub

    <Fact>
    Public Sub J35_SubjectMenuListsShiftsAndAUnionEntry()
        Dim t = NovaTurma(2303, "J35")
        Dim ps As New ProfessorService()
        ' Teacher 0 gives the whole class's menu.
        Dim turma = ps.DaListaDisciplinasProfessorMenuSumariosWeb(t.Id, 0, False)
        ' The two shifts of one subject tie on the offer's order, so their relative order is the database's.
        Assert.Equal({"<Todos os Turnos (S3M)>", "S3-Portugues J35"}, turma.Skip(2).Select(Function(d) d.Disciplina).ToArray())
        Assert.Equal({"S3-Matematica J35 (T1)", "S3-Matematica J35 (T2)"}, turma.Take(2).Select(Function(d) d.Disciplina).OrderBy(Function(x) x).ToArray())
        ' Chave is the subject key, a # and a shift key. The union entry uses shift 0, and the
        ' one-shift subject uses its own shift key.
        Assert.Equal({t.Disc & "#0", t.Disc2 & "#" & t.Ot3}, turma.Skip(2).Select(Function(d) d.Chave).ToArray())
        ' For Prof, the menu has his two shifts first and then the union entry.
        Dim prof = ps.DaListaDisciplinasProfessorMenuSumariosWeb(t.Id, t.Prof, True)
        Assert.Equal({t.Ot1, t.Ot2}, prof.Take(2).Select(Function(d) d.FK_OfertaTurno).OrderBy(Function(x) x).ToArray())
        Assert.Equal(0, prof(2).FK_OfertaTurno)
        Assert.Equal("<Todos os Turnos (S3M)>", prof(2).Disciplina)

        ' The summaries listed (through SqlClient) newest first: numbered by position for a teacher, by their stored numbers for all.
        Dim s1 = Sumario(t, #10/5/2023#, t.Tempo2, 1, "S3-Equacoes")
        Dim s2 = Sumario(t, #10/5/2023#, t.Tempo1, 2, "S3-Funcoes")
        Dim s3 = Sumario(t, #10/9/2023#, t.Tempo1, 7, "S3-Limites", ot:=t.Ot2)
        Sumario(t, #11/2/2023#, t.Tempo1, 8, "S3-fora")
        ' The range ends before the fourth summary, so the list holds three.
        Dim lista = ps.DaListaSumariosWeb(#9/1/2023#, #10/31/2023#, New List(Of Integer) From {t.Ot1, t.Ot2}, t.Disc, t.Id, t.Prof, False)
        ' Newest first: s3's later day comes first, and on the shared day the later period, s1,
        ' comes before s2.
        Assert.Equal({s3, s1, s2}, lista.Select(Function(x) x.Pk_ProfessorSumario).ToArray())
        Assert.Equal({"S3-Limites", "S3-Equacoes", "S3-Funcoes"}, lista.Select(Function(x) x.Sumario).ToArray())
        ' Datas lines are the date, the fixed times and the number. For a teacher s3 shows 3, its
        ' position among three, not its stored 7.
        Assert.Equal({"09/10/2023", "08:30 - 09:20", "Sumário Nº : 3"}, Split(lista(0).Datas, vbCrLf).Take(3).ToArray())
        ' With teacher 0 the stored numbers 7, 1 and 2 appear instead.
        Assert.Equal({"Sumário Nº : 7", "Sumário Nº : 1", "Sumário Nº : 2"}, ps.DaListaSumariosWeb(#9/1/2023#, #10/31/2023#, New List(Of Integer) From {t.Ot1, t.Ot2}, t.Disc, t.Id, 0, False).Select(Function(x) Split(x.Datas, vbCrLf)(2)).ToArray())
        ' Prof2 teaches neither shift of this subject, so the list is empty.
        Assert.Empty(ps.DaListaSumariosWeb(#9/1/2023#, #10/31/2023#, New List(Of Integer) From {t.Ot1}, t.Disc, t.Id, t.Prof2, False))
        ' Latest text per teacher and shift, ignoring any date range. Shift 1 gives the summary
        ' outside the earlier range, shift 2 gives s3, and Prof2 has none.
        Assert.Equal({"S3-fora", "S3-Limites", ""}, {ps.RecuperaTextoUltimoSumario(t.Prof, t.Ot1, t.Id, t.Disc, 0), ps.RecuperaTextoUltimoSumario(t.Prof, t.Ot2, t.Id, t.Disc, 0), ps.RecuperaTextoUltimoSumario(t.Prof2, t.Ot1, t.Id, t.Disc, 0)})
        ' The last summary of the module distribution asked for, not another module's.
        ps.AlteraDistribuicaoModuloDoSumario(s1, 303600)
        ' With a distribution asked, only its summaries count; 0 ignores distributions.
        Assert.Equal({"S3-Equacoes", "S3-fora"}, {ps.RecuperaTextoUltimoSumario(t.Prof, t.Ot1, t.Id, t.Disc, 303600), ps.RecuperaTextoUltimoSumario(t.Prof, t.Ot1, t.Id, t.Disc, 0)})
    End Sub

    <Fact>
    Public Sub J36_SummaryDocumentsAreSavedListedRenamedAndDeleted()
        Dim t = NovaTurma(2304, "J36")
        Dim idSum = Sumario(t, #10/5/2023#, t.Tempo1, 1, "S3-x")
        Dim img As New ImagensService()
        ' b is saved before a.
        Dim b = img.GravaDocumentoSumario(0, idSum, "S3-b.pdf", "S3-B", {9, 8, 7})
        Dim a = img.GravaDocumentoSumario(0, idSum, "S3-a.pdf", "S3-A", {1})
        img.GravaDescricaoSumario(b, "S3-B2")
        Dim lista = img.DaListaDocumentosSumario(idSum)
        ' Listed with a before b although b was saved first, so save order does not decide the
        ' listing.
        Assert.Equal({"S3-a.pdf", "S3-b.pdf"}, lista.Select(Function(d) d.NomeFicheiro).ToArray())
        ' The stored bytes come back unchanged.
        Assert.Equal(New Byte() {9, 8, 7}, lista(1).Documento)
        Assert.Equal("S3-B2", img.DaDadosDocumentoSumario(b).Descricao)
        img.ApagaDocumentoSumario(a)
        ' Reading a deleted document gives Nothing rather than throwing.
        Assert.Null(img.DaDadosDocumentoSumario(a))
        Assert.Single(img.DaListaDocumentosSumario(idSum))
    End Sub

    <Fact>
    Public Sub J37_JointLessonGroupsLinkClassesAndTheirSummaries()
        Dim t = NovaTurma(2305, "J37a")
        ' The second class shares the first class's teacher, so one teacher holds shifts in both.
        Dim u = NovaTurma(2305, "J37b", t.Prof)
        Dim ac As New AulasConjuntasServiceNew()
        ' Both first-shift teacher rows join group number 303701. Key 0 on each DTO asks for a new
        ' row.
        ac.GravaGrupoAulasConjuntas(New List(Of DTOGrupoAulasConjuntas) From {
            New DTOGrupoAulasConjuntas(0, t.Pt1, 303701, 0, "", 0, "", 0), New DTOGrupoAulasConjuntas(0, u.Pt1, 303701, 0, "", 0, "", 0)})
        ' One group row per member, ordered by key, so grupos(0) is the first class's row and
        ' grupos(1) the second's.
        Dim grupos = Database.Query("SELECT PK_GrupoAulasConjuntas FROM M_GrupoAulasConjuntas WHERE Grupo = 303701 ORDER BY 1").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToList()

        Dim ofertas = ac.DaAulasConjuntasIDProfessor(t.Prof, 2305)
        ' Four offers: the teacher's two shifts in each class.
        Assert.Equal(4, ofertas.Count)
        Dim emGrupo = ofertas.Where(Function(o) o.Grupo = 303701).OrderBy(Function(o) o.FK_Turma).ToList()
        Assert.Equal({t.Id, u.Id}, emGrupo.Select(Function(o) o.FK_Turma).ToArray())
        ' NomeTurno reads shift number, year name in brackets, class, and then the course name
        ' with its bracketed part dropped.
        Assert.Equal("1(10) S3-J37a (S3-Curso )", emGrupo(0).NomeTurno)
        Assert.Equal("S3-Matematica J37a (T1)", emGrupo(0).Disciplina)
        ' A single summary entry for the group, with both classes' names joined by " + ".
        Dim resumo = Assert.Single(ac.VerificaProfessorTemAulasConjuntas(t.Prof, 2305))
        Assert.Equal({"1(10) S3-J37a", "1(10) S3-J37b"}, Split(resumo.NomeTurno, " + ").OrderBy(Function(x) x).ToArray())
        Assert.Equal(t.Id, ac.DaIDPrimeiraTurmaAulasConjuntas(grupos(0)))
        Assert.Equal(u.Ot1, ac.DaIDPrimeiraOfertaTurnoAulasConjuntas(grupos(1)))
        Assert.Equal("S3-Matematica J37b", Assert.Single(ac.DaDisciplinaParaSumarioAulasConjuntas(grupos(1))).Disciplina)

        ' The prefixed random string is the link value shared by the two joint summaries.
        Dim guid = "S3-" & System.Guid.NewGuid().ToString()
        Dim s1 = Sumario(t, #10/5/2023#, t.Tempo1, 1, "S3-conjunta", guid)
        Dim s2 = Sumario(u, #10/5/2023#, u.Tempo1, 1, "S3-conjunta", guid)
        Dim sozinho = Sumario(t, #10/6/2023#, t.Tempo1, 2, "S3-so")
        ' Either summary of the pair returns both keys.
        Assert.Equal({s1, s2}, ac.DaListaIDsSumarioAulasConjuntas(s2).OrderBy(Function(x) x).ToArray())
        Assert.Empty(ac.DaListaIDsSumarioAulasConjuntas(sozinho))
        Assert.Equal({t.Ot1, u.Ot1}, ac.DaListaIDOfertaTurnoSumarioAulasConjuntas(guid).OrderBy(Function(x) x).ToArray())
        ' A blank link value returns the single value -1.
        Assert.Equal({-1}, ac.DaListaIDOfertaTurnoSumarioAulasConjuntas(" "))
        ' A summary outside any group lists no students for absences.
        Assert.Empty(ac.DaListaAlunosParaFaltasSumarioAulasConjuntas(sozinho, 1))
        ' Editing a summary that is not shared saves nothing and returns 0.
        Assert.Equal(0, ac.GavaSumarioProfessorAulasConjuntas(sozinho, 2305, #9/1/2023#, #6/30/2024#, grupos(0), t.Prof, #10/6/2023#, t.Tempo1, t.Disc, 0, 2, "S3-mudado", "", "", 1, "P", ""))
        Assert.Equal("S3-so", Database.Query("SELECT DescricaoSumario FROM P_ProfessorSumario WHERE PK_ProfessorSumario = @p0", sozinho).Rows(0)(0))

        ' A new shared summary on 4 Oct goes to both classes, each class renumbered (through SqlClient); the edit moves it to 7 Oct.
        Dim num = Function(ids As Integer()) ids.Select(Function(i) Database.Query("SELECT NumeroSumario FROM P_ProfessorSumario WHERE PK_ProfessorSumario = @p0", i).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).SingleOrDefault()).ToArray()
        ' Key 0 creates a shared summary dated before the existing ones; the number 9 passed is
        ' replaced by the renumbering.
        Dim novo = ac.GavaSumarioProfessorAulasConjuntas(0, 2305, #9/1/2023#, #6/30/2024#, grupos(0), t.Prof, #10/4/2023#, t.Tempo1, t.Disc, 0, 9, "S3-conj2", "08:30", "09:20", 1, "P", "")
        Dim novos = Database.Query("SELECT PK_ProfessorSumario FROM P_ProfessorSumario WHERE SumarioAulasConjuntas = (SELECT SumarioAulasConjuntas FROM P_ProfessorSumario WHERE PK_ProfessorSumario = @p0) ORDER BY FK_Turma", novo).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray()
        ' In the first class the new summary is earliest, so it is 1 and pushes s1 to 2 and
        ' sozinho to 3. In the second class its copy is 1, ahead of s2.
        Assert.Equal({1, 2, 3, 1}, num({novos(0), s1, sozinho, novos(1)}))
        ' Only shared summaries are listed, newest first, so sozinho is absent.
        Dim lista = ac.DaListaSumariosWebAulasConjuntas(#9/1/2023#, #6/30/2024#, t.Disc, grupos(0), t.Prof, False)
        Assert.Equal({"S3-conjunta", "S3-conj2"}, lista.Select(Function(x) x.Sumario).ToArray())
        ' Sumario_AulasConjuntas carries the link value, and the first entry shows number 2.
        Assert.Equal({guid, "Sumário Nº : 2"}, {lista(0).Sumario_AulasConjuntas, Split(lista(0).Datas, vbCrLf)(2)})
        ac.GavaSumarioProfessorAulasConjuntas(novos(0), 2305, #9/1/2023#, #6/30/2024#, grupos(0), t.Prof, #10/7/2023#, t.Tempo1, t.Disc, 0, 9, "S3-conj2 II", "08:30", "09:20", 1, "P", "")
        ' After the move, the first class numbers s1 1, sozinho 2 and the moved summary 3, while
        ' the second class's copy stays 1.
        Assert.Equal({3, 1, 2, 1}, num({novos(0), s1, sozinho, novos(1)}))
        ' Absences of the shared summary list the students of both classes; deleting it renumbers what is left.
        Dim dia = Id("INSERT INTO M_LinhaMatriculaFalta (FK_LinhaMatricula, DataFalta) VALUES (@p0, '2023-10-05')", u.Linhas(1))
        Database.Exec("INSERT INTO M_TempoTipoFalta (FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo) VALUES (@p0, 2, 1)", dia)
        ' Students 1 and 2 of each class appear, and only the marked student has the flag set and
        ' a day-line key.
        Assert.Equal({"S3-Aluno J37a1:0:0", "S3-Aluno J37a2:0:0", "S3-Aluno J37b1:0:0", "S3-Aluno J37b2:1:" & dia},
                     ac.DaListaAlunosParaFaltasSumarioAulasConjuntas(s1, 1).Select(Function(a) a.NomeAluno & ":" & a.Falta_Material & ":" & a.PK_LinhaMatriculaFalta).OrderBy(Function(x) x).ToArray())
        ' Deleting s2 also deletes its partner s1 (both read 0). The first class then numbers
        ' sozinho 1 and the moved summary 2.
        ac.ApagaSumarioAulasConjuntasWeb(s2, #9/1/2023#, #6/30/2024#, 1, "P", "")
        Assert.Equal({0, 0, 1, 2}, num({s1, s2, sozinho, novos(0)}))

        ' Removes the group rows in the list.
        ac.ApagaAulasConjuntas(grupos)
        Assert.Empty(ac.VerificaProfessorTemAulasConjuntas(t.Prof, 2305))
    End Sub

    <Fact>
    Public Sub J38_StudentsOfTheSubjectAndAbsenceMarking()
        Dim t = NovaTurma(2306, "J38")
        Dim ps As New ProfessorService()
        ' Shift 0 returns only students 1 and 2; student 3 (shift 2, NF) and student 4 (not
        ' presential) are left out.
        Dim alunos = ps.DaListaAlunosProfessor(t.Prof, t.Id, t.Disc, 0, 1)
        Assert.Equal({"S3-Aluno J381", "S3-Aluno J382"}, alunos.OrderBy(Function(a) a.NumOrdem).Select(Function(a) a.NomeAluno).ToArray())
        Assert.Equal({"F", "F"}, alunos.Select(Function(a) a.Situacao).ToArray())
        ' Shift 2's only student has the NF situation, and the list comes back empty.
        Assert.Empty(ps.DaListaAlunosProfessor(t.Prof, t.Id, t.Disc, t.Ot2, 1))
        ' The director's list holds all four students, each with P.
        Dim dt = ps.DaListaAlunosProfessorParaDirectorTurma(t.Id, 0, 0)
        Assert.Equal(4, dt.Count)
        Assert.All(dt, Sub(a) Assert.Equal("P", a.Situacao))

        ' Student 1 gets an absence in period 1 on a day line that only had period 2; student 2 loses his only one.
        Dim idSum = Sumario(t, #10/5/2023#, t.Tempo1, 1, "S3-x")
        Dim dia1 = Id("INSERT INTO M_LinhaMatriculaFalta (FK_LinhaMatricula, DataFalta) VALUES (@p0, '2023-10-05')", t.Linhas(0))
        Database.Exec("INSERT INTO M_TempoTipoFalta (FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo) VALUES (@p0, 4, 2)", dia1)
        Dim dia3 = Id("INSERT INTO M_LinhaMatriculaFalta (FK_LinhaMatricula, DataFalta) VALUES (@p0, '2023-10-05')", t.Linhas(2))
        Dim tipo3 = Id("INSERT INTO M_TempoTipoFalta (FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo) VALUES (@p0, 4, 1)", dia3)
        Dim dia2 = Id("INSERT INTO M_LinhaMatriculaFalta (FK_LinhaMatricula, DataFalta) VALUES (@p0, '2023-10-05')", t.Linhas(1))
        Database.Exec("INSERT INTO M_TempoTipoFalta (FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo) VALUES (@p0, 1, 1)", dia2)
        ' The day lines and period-1 absences are read through SqlClient; rows without a day-line key look theirs up.
        Dim faltas = Function() ps.DaListaAlunosParaFaltasSumario(idSum, 1).Select(Function(a) a.NomeAluno & ":" & a.PK_LinhaMatriculaFalta & ":" & a.Falta_Injustificada & a.Falta_Material).OrderBy(Function(x) x).ToArray()
        ' Student 1's day line has no period-1 absence, so key 0; student 2 shows key dia2 and
        ' flags 1 and 0.
        Assert.Equal({"S3-Aluno J381:0:00", "S3-Aluno J382:" & dia2 & ":10"}, faltas())
        ' Finds the day line by enrolment line and date, and returns 0 when there is none.
        Assert.Equal({dia1, 0}, {ps.DaIDLinhaMatriculaFalta(t.Linhas(0), #10/5/2023#), ps.DaIDLinhaMatriculaFalta(t.Linhas(0), #10/6/2023#)})
        ' Student 1 is marked, student 2 is cleared, student 3 changes on its existing day line
        ' dia3, and student 4, who had no day line, is marked.
        ps.GravaMarcacaoFaltasAlunos(New List(Of DTOFaltasAlunoParaSumario) From {
            New DTOFaltasAlunoParaSumario(0, t.Linhas(0), t.Alunos(0), "", 0, 1, 0, 0, 1, 1),
            New DTOFaltasAlunoParaSumario(0, t.Linhas(1), t.Alunos(1), "", 0, 2, 0, 0, 0, 0),
            New DTOFaltasAlunoParaSumario(dia3, t.Linhas(2), t.Alunos(2), "", 0, 3, 1, 1, 0, 0),
            New DTOFaltasAlunoParaSumario(0, t.Linhas(3), t.Alunos(3), "", 0, 4, 0, 1, 0, 0)}, idSum, "S3-user", "Web")
        ' Student 1 now reports his day line and a material flag, and student 2 reports nothing.
        Assert.Equal({"S3-Aluno J381:" & dia1 & ":01", "S3-Aluno J382:0:00"}, faltas())
        ' Student 4 gets a new day line with period 1 and type 4.
        Assert.Equal("1:4", CStr(Database.Query("SELECT CONCAT(Tempo, ':', FK_TipoFalta) FROM M_TempoTipoFalta WHERE FK_LinhaMatriculaFalta = @p0", ps.DaIDLinhaMatriculaFalta(t.Linhas(3), #10/5/2023#)).Rows(0)(0)))

        ' Period 1 is added after the existing period 2 on the same day line.
        Assert.Equal({"2:4", "1:2"}, Database.Query("SELECT CONCAT(Tempo, ':', FK_TipoFalta) FROM M_TempoTipoFalta WHERE FK_LinhaMatriculaFalta = @p0 ORDER BY PK_TempoTipoFalta", dia1).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
        ' Clearing student 2's only absence removes the whole day line.
        Assert.Equal(0, Database.Query("SELECT 1 FROM M_LinhaMatriculaFalta WHERE PK_LinhaMatriculaFalta = @p0", dia2).Rows.Count)
        ' Student 3's absence row keeps its key and changes its type to 1.
        Assert.Equal(1, CInt(Database.Query("SELECT FK_TipoFalta FROM M_TempoTipoFalta WHERE PK_TempoTipoFalta = @p0", tipo3).Rows(0)(0)))
        ' The removal is logged with user, channel and the removed day line's key.
        Assert.Contains("S3-user (Web): LinhaMatriculaFalta " & dia2, CStr(Database.Query("SELECT Descricao FROM M_Log WHERE CreatedBy = 'S3-user'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub J38_DirectorListGivesNPForOnlyInactiveLines()
        Dim t = NovaTurma(2311, "J38NP")
        ' Only the first student's line is made inactive.
        Database.Exec("UPDATE M_LinhaMatricula SET Activo = 0 WHERE PK_LinhaMatricula = @p0", t.Linhas(0))
        Dim dt = New ProfessorService().DaListaAlunosProfessorParaDirectorTurma(t.Id, 0, 0)
        ' The inactive line gives NP and the three active ones give P.
        Assert.Equal({"NP", "P", "P", "P"}, dt.OrderBy(Function(a) a.NumOrdem).Select(Function(a) a.Situacao).ToArray())
    End Sub

    <Fact>
    Public Sub J39_DirectorSummariesAreSavedAndListedByTypeAndYear()
        Dim t = NovaTurma(2307, "J39")
        Dim ps As New ProfessorService()
        ' Three summaries in school year 2307, two DT and one DC, plus one DT in 2308.
        ps.GravaSumarioDTurmaDCurso(New List(Of DTOsumarioDTurmaDCurso) From {
            New DTOsumarioDTurmaDCurso(0, #10/5/2023 3:45:00 PM#, "S3-reuniao", t.Prof, t.Id, "DT", 2307),
            New DTOsumarioDTurmaDCurso(0, #11/7/2023#, "S3-pais", t.Prof, t.Id, "DT", 2307),
            New DTOsumarioDTurmaDCurso(0, #11/8/2023#, "S3-curso", t.Prof, t.Id, "DC", 2307),
            New DTOsumarioDTurmaDCurso(0, #11/9/2023#, "S3-outro ano", t.Prof, t.Id, "DT", 2308)})
        Dim dt = ps.DaListaSumariosDTurmaDCurso(t.Prof, t.Id, "DT", 2307)
        ' Newest first, and the 2308 row is excluded.
        Assert.Equal({"S3-pais", "S3-reuniao"}, dt.Select(Function(s) s.Sumario).ToArray())
        ' Stored without the time of day, so it compares equal to midnight.
        Assert.Equal(#10/5/2023#, dt(1).DataSumario)
        ' Class 0 lists across classes; the one DC summary is returned.
        Assert.Single(ps.DaListaSumariosDTurmaDCurso(t.Prof, 0, "DC", 2307))
        Dim editado = dt(0)
        editado.Sumario = "S3-pais II"
        ' The edited DTO keeps its key, so this save updates the row.
        ps.GravaSumarioDTurmaDCurso(New List(Of DTOsumarioDTurmaDCurso) From {editado})
        ' Type D_ returns DT and DC rows together, and the edited one is second.
        Assert.Equal("S3-pais II", ps.DaListaSumariosDTurmaDCurso(t.Prof, 0, "D_", 2307)(1).Sumario)
    End Sub

    <Fact>
    Public Sub J40_BehaviourRecordsAreListedWithTeacherAndSubject()
        Dim t = NovaTurma(2308, "J40")
        Dim ps As New ProfessorService()
        ' The date text carries a time and is read day first under pt-PT.
        ps.GravaMatriculaComportamentoAluno(0, t.Matriculas(0), t.Prof2, t.Disc2, t.Id, "12-11-2023 10:15:00", 3, "S3-falou")
        ps.GravaMatriculaComportamentoAluno(0, t.Matriculas(0), t.Prof, t.Disc, t.Id, "05-10-2023", 1, "S3-atrasou")
        Dim lista = ps.DaListaComportamentosAluno(t.Matriculas(0))
        ' Oldest first, each row joined to its teacher and subject names.
        Assert.Equal({"S3-atrasou", "S3-falou"}, lista.Select(Function(c) c.Comportamento).ToArray())
        Assert.Equal({"S3-Prof J40", "S3-Outro J40"}, lista.Select(Function(c) c.NomeProfessor).ToArray())
        Assert.Equal({"S3-Matematica J40", "S3-Portugues J40"}, lista.Select(Function(c) c.NomeDisciplina).ToArray())
        Assert.Equal(#11/12/2023 10:15:00 AM#, lista(1).Data)
        ' DataTexto holds only the time part, and is empty when the text had none.
        Assert.Equal({"", "10:15:00"}, lista.Select(Function(c) c.DataTexto).ToArray())
        ' An existing key updates that record, so the count stays two.
        ps.GravaMatriculaComportamentoAluno(lista(0).Pk_MatriculaComportamentoAluno, t.Matriculas(0), t.Prof, t.Disc, t.Id, "05-10-2023", 2, "S3-atrasou muito")
        Assert.Equal(2, ps.DaListaComportamentosAluno(t.Matriculas(0)).Count)
        Assert.Empty(ps.DaListaComportamentosAluno(t.Matriculas(1)))
    End Sub

    <Fact>
    Public Sub J41_MinutesWithAgendaAndMembersAreSavedListedAndDeleted()
        Dim t = NovaTurma(2309, "J41")
        ' School year 2309 for school 303, with period start dates; the third period has no end
        ' date.
        Database.Exec("INSERT INTO D_AnoLectivo (Ano, FK_Escola, P1DataInicio, P1DataFim, P2DataInicio, P2DataFim, P3DataInicio) VALUES (2309, 303, '2023-09-15', '2023-12-15', '2024-01-03', '2024-03-22', '2024-04-08')")
        Dim ps As New ProfessorService()
        ' Saved with key 0 and the locked flag True. The fifth and sixth arguments are two
        ' teachers, and the secretary listed is the second of them.
        ps.GravaActaEquipaPegagogica(0, t.Id, #3/20/2024#, "15:00", t.Prof, t.Prof2, "S3-acta 2", True,
            New List(Of DTOActasOrdemTrabalho) From {New DTOActasOrdemTrabalho(0, "S3-notas")}, New List(Of DTOActasOutrosElementos))
        ps.GravaActaEquipaPegagogica(0, t.Id, #12/18/2023#, "17:00", t.Prof2, t.Prof, "S3-acta 1", False,
            New List(Of DTOActasOrdemTrabalho) From {New DTOActasOrdemTrabalho(0, "S3-faltas"), New DTOActasOrdemTrabalho(0, "S3-outros")},
            New List(Of DTOActasOutrosElementos) From {New DTOActasOutrosElementos(0, "S3-Psicologia", "S3-Ana"), New DTOActasOutrosElementos(0, "S3-Educacao Especial", "S3-Rui")})
        Dim actas = ps.DaListaActasEquipaPedagogica(t.Id)
        ' Listed oldest first: the December minutes, whose secretary is Prof, come before the
        ' March ones.
        Assert.Equal({"S3-Prof J41", "S3-Outro J41"}, actas.Select(Function(a) a.Secretario).ToArray())
        ' ActaBloqueada follows the boolean passed when each minutes record was saved.
        Assert.Equal({False, True}, actas.Select(Function(a) a.ActaBloqueada).ToArray())
        Dim a1 = actas(0).PK_EquipaPedagogicaActas
        Assert.Equal({"S3-faltas", "S3-outros"}, ps.DaListaActasOrdemTrabalhos(a1).Select(Function(o) o.Descricao).OrderBy(Function(x) x).ToArray())
        ' Other members come back ordered by their discipline text: Educacao before Psicologia, so
        ' Rui before Ana.
        Assert.Equal({"S3-Rui", "S3-Ana"}, ps.DaListaActasOutrosElementos(a1).Select(Function(o) o.Professor).ToArray())
        Dim us As New UtilService()
        ' Each date falls inside a period of school year 2309: December gives period 1 and March
        ' gives period 2.
        Assert.Equal(1, us.DaPeriodoImpressaoActa(t.Id, 9, True, a1))
        Assert.Equal(2, us.DaPeriodoImpressaoActa(t.Id, 9, True, actas(1).PK_EquipaPedagogicaActas))
        ' False deletes from the team minutes, and the agenda rows go with them.
        ps.ApagaActasEquipaPedagogica(a1, False)
        Assert.Single(ps.DaListaActasEquipaPedagogica(t.Id))
        Assert.Empty(ps.DaListaActasOrdemTrabalhos(a1))

        Dim curso = Id("INSERT INTO C_Curso (Nome, FK_Escola) VALUES ('S3-Curso DC', 303)")
        ' Course minutes are inserted directly, with Prof as president and Prof2 as secretary.
        Dim dc = Id("INSERT INTO M_ActasDireccaoCurso (FK_Curso, Data, Hora, FK_Presidente, FK_Secretario, Acta) VALUES (@p0, '2024-05-02', '16:00', @p1, @p2, 'S3-dc')", curso, t.Prof, t.Prof2)
        Database.Exec("INSERT INTO M_ActasDireccaoCursoOrdemTrabalhos (FK_ActaDireccaoCurso, OrdemTrabalhos) VALUES (@p0, 'S3-estagios')", dc)
        Database.Exec("INSERT INTO M_ActasDireccaoCursoOutrosElementos (FK_ActaDireccaoCurso, Disciplina, Professor) VALUES (@p0, 'S3-Z', 'S3-Eva'), (@p0, 'S3-A', 'S3-Ivo')", dc)
        Dim dcs = Assert.Single(ps.DaListaActasDireccaoCurso(curso))
        Assert.Equal({"S3-Prof J41", "S3-Outro J41"}, {dcs.Presidente, dcs.Secretario})
        Assert.False(dcs.ActaBloqueada)
        Assert.Equal("S3-estagios", Assert.Single(ps.DaListaActasDireccaoCursoOrdemTrabalhos(dc)).Descricao)
        ' Ordered by the discipline text again: S3-A before S3-Z, so Ivo before Eva.
        Assert.Equal({"S3-Ivo", "S3-Eva"}, ps.DaListaActasDireccaoCursoOutrosElementos(dc).Select(Function(o) o.Professor).ToArray())
        ' The course minutes' May date falls after the third period's start, so period 3.
        Assert.Equal(3, us.DaPeriodoImpressaoActa(t.Id, 9, False, dc))
        ' A class in school year 2310, which has no D_AnoLectivo row, gets back the 9 passed in.
        Assert.Equal(9, us.DaPeriodoImpressaoActa(NovaTurma(2310, "J41b").Id, 9, False, dc))
        ' True deletes from the course minutes, and their other-members rows go as well.
        ps.ApagaActasEquipaPedagogica(dc, True)
        Assert.Empty(ps.DaListaActasDireccaoCurso(curso))
        Assert.Empty(ps.DaListaActasDireccaoCursoOutrosElementos(dc))
    End Sub
End Class
