Imports System.Globalization
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>Rows of the print tests (ids 606000-606999, years 2601-2619, schools 601-619, names "I6-").</summary>
Friend NotInheritable Class DadosImpressoes
    ''' <summary>
    ''' By default the class gets school-year id 14 and no director (0).
    ''' </summary>
    Shared Sub Turma(id As Integer, ano As Integer, nome As String, Optional fkAno As Integer = 14, Optional director As Integer = 0)
        Database.Exec("INSERT INTO M_Turma (PK_Turma, AnoLectivo, Designacao, FK_Ano, FK_ProfessorDirectorTurma) VALUES (@p0, @p1, @p2, @p3, @p4)", id, ano, nome, fkAno, director)
    End Sub
    Shared Sub Curso(id As Integer, oficial As Boolean)
        ' The course name is built from its id, and every course is placed in school 601.
        Database.Exec("INSERT INTO C_Curso (PK_Curso, Nome, FK_Escola, CursoOficial) VALUES (@p0, @p1, 601, @p2)", id, "I6-Curso" & id, oficial)
    End Sub
    Shared Sub Disciplina(id As Integer, nome As String, Optional sigla As String = Nothing)
        Database.Exec("INSERT INTO C_Disciplina (PK_Disciplina, NomeExtenso, Sigla) VALUES (@p0, @p1, @p2)", id, nome, sigla)
    End Sub
    Shared Sub Matriz(id As Integer, curso As Integer, disciplina As Integer, Optional grupo As Integer = 0, Optional ordem As Integer = 1)
        ' Group 0 and order 1 are the defaults. The order is what J71 and J77 rely on for
        ' curricular order.
        Database.Exec("INSERT INTO C_MatrizCurricular (PK_MatrizCurricular, FK_Curso, FK_Disciplina, FK_GrupoOpcaoDisciplinar, Ordem) VALUES (@p0, @p1, @p2, @p3, @p4)", id, curso, disciplina, grupo, ordem)
    End Sub

    ''' <summary>An offer of the matrix row in the class, and its shift with the same id (number 1).</summary>
    Shared Sub Oferta(id As Integer, turma As Integer, matriz As Integer, Optional carga As Integer = 60, Optional ordem As Integer = 1)
        ' The offer is always in school 601, with a default workload of 60 and order 1.
        Database.Exec("INSERT INTO M_OfertaCurricular (PK_OfertaCurricular, FK_Turma, FK_MatrizCurricular, CargaHoraria, FK_Escola, Ordem) VALUES (@p0, @p1, @p2, @p3, 601, @p4)", id, turma, matriz, carga, ordem)
        ' The shift reuses the offer's id, so tests pass an offer id wherever Linha or
        ' ProfessorTurno expects a shift id.
        Database.Exec("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (@p0, @p0, 1)", id)
    End Sub
    Shared Sub Aluno(id As Integer, nome As String, processo As Integer)
        Database.Exec("INSERT INTO I_IdentAluno (PK_IdentAluno, Nome, NumeroProcesso, FK_Escola) VALUES (@p0, @p1, @p2, 601)", id, nome, processo)
    End Sub

    ''' <summary>An enrolment of the student, class number ordem.</summary>
    Shared Sub Matricula(id As Integer, aluno As Integer, ordem As Integer)
        ' Every enrolment is made presential (Presencial 1). ordem is the student's number in the
        ' class.
        Database.Exec("INSERT INTO M_Matricula (PK_Matricula, FK_Aluno, NumeroOrdemTurma, Presencial) VALUES (@p0, @p1, @p2, 1)", id, aluno, ordem)
    End Sub
    Shared Sub Linha(id As Integer, matricula As Integer, turno As Integer, Optional situacao As Integer = 1, Optional dataSituacao As Object = Nothing)
        ' If() turns a missing date into DBNull.Value, so the parameter is written as SQL NULL.
        Database.Exec("INSERT INTO M_LinhaMatricula (PK_LinhaMatricula, FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula, DataSituacao) VALUES (@p0, @p1, @p2, @p3, @p4)", id, matricula, turno, situacao, If(dataSituacao, DBNull.Value))
    End Sub
    Shared Sub Professor(id As Integer, nome As String)
        ' The short name stored is the last word of the name, which is what the J70 test expects
        ' in its Docente column.
        Database.Exec("INSERT INTO D_Professor (PK_Professor, Nome, NomeReduzido, FK_Escola, Apagado) VALUES (@p0, @p1, @p2, 601, 0)", id, nome, nome.Split(" "c).Last())
    End Sub
    ''' <summary>
    ''' The counter is Shared, so it keeps counting across test instances in the run and the
    ''' generated keys never repeat. More than 499 calls would run past the 606999 limit of this
    ''' file's range.
    ''' </summary>
    Private Shared proximo As Integer = 606500
    ''' <summary>Inserts a row whose key (the first column named) the test need not know: the next id of 606501-606999.</summary>
    Shared Sub Novo(tabelaEColunas As String, ParamArray valores() As Object)
        proximo += 1
        ' The generated key is put in front of the values, so the column list passed in must name
        ' the key column first and have one more column than values.
        Dim todos = {CObj(proximo)}.Concat(valores).ToArray()
        ' Worked example: Novo("T (K, A, B)", x, y) runs "INSERT INTO T (K, A, B) VALUES (@p0,
        ' @p1, @p2)" with @p0 set to the next key, such as 606501.
        Database.Exec("INSERT INTO " & tabelaEColunas & " VALUES (" & String.Join(", ", todos.Select(Function(v, i) "@p" & i)) & ")", todos)
    End Sub
    Shared Sub Habilitacao(id As Integer, aluno As Integer, Optional curso As Integer = 0)
        Database.Exec("INSERT INTO M_HabilitacoesRecorrente (PK_HabilitacoesRecorrente, FK_Aluno, FK_Curso) VALUES (@p0, @p1, @p2)", id, aluno, curso)
    End Sub
    Shared Sub HabDisciplina(id As Integer, hab As Integer, disciplina As Integer, Optional grupo As Integer = 0, Optional final As Integer = 0)
        Database.Exec("INSERT INTO M_HabilitacoesRecorrenteDisciplinas (PK_HabilitacoesRecorrenteDisciplinas, FK_HabilitacoesRecorrente, FK_Disciplina, FK_GrupoOpcaoDisciplina, ClassificacaoFinal) VALUES (@p0, @p1, @p2, @p3, @p4)", id, hab, disciplina, grupo, final)
    End Sub
    Shared Sub HabModulo(habDisciplina As Integer, modulo As Integer, nota As Object, data As Object, Optional alinea As Integer = 0)
        ' A missing grade or date is sent as NULL. alinea defaults to 0.
        Novo("M_HabilitacoesRecorrenteDisciplinasModulos (PK_HabilitacoesRecorrenteDisciplinasModulos, FK_HabilitacoesRecorrenteDisciplinas, FK_Modulo, Nota, DataNota, FK_Alinea)", habDisciplina, modulo, If(nota, DBNull.Value), If(data, DBNull.Value), alinea)
    End Sub

    ''' <summary>An absence of the enrolment line on the day, one period per absence type given.</summary>
    Shared Sub Falta(id As Integer, linha As Integer, dia As Date, ParamArray tipos() As Integer)
        ' The absence row is written first because the period rows below point at it.
        Database.Exec("INSERT INTO M_LinhaMatriculaFalta (PK_LinhaMatriculaFalta, FK_LinhaMatricula, DataFalta) VALUES (@p0, @p1, @p2)", id, linha, dia)
        For t = 0 To tipos.Length - 1
            ' Each type given becomes one period, numbered from 1 in argument order. Passing the
            ' same type twice therefore counts two periods on the same day. With no types, the
            ' absence has no periods, which J69 uses before adding a period 2 by hand.
            Novo("M_TempoTipoFalta (PK_TempoTipoFalta, FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo)", id, tipos(t), t + 1)
        Next
    End Sub
    Shared Sub ProfessorTurno(id As Integer, turno As Integer, professor As Integer, Optional activo As Boolean = True)
        ' A teacher's assignment to the shift is active unless False is passed.
        Database.Exec("INSERT INTO P_ProfessorTurno (PK_ProfessorTurno, FK_OfertaTurno, FK_Professor, Activo) VALUES (@p0, @p1, @p2, @p3)", id, turno, professor, activo)
    End Sub
End Class

<Collection("db")>
Public Class ImpressoesTests
    ''' <summary>
    ''' Built again for each fact along with the test class, so no state carries over between tests.
    ''' </summary>
    Private ReadOnly imp As New ImpressoesServicesNew()

    Public Sub New()
        ' pt-PT makes the dates in the expected strings come out day-first with slashes.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-PT")
    End Sub

    ''' <summary>J68: seven students of a class on the photo sheet, six a row, short names, photos where stored.</summary>
    <Fact>
    Public Sub J68_Mapa039SeisAlunosPorLinhaComFotoENomeCurto()
        DadosImpressoes.Turma(606000, 2601, "I6-A")
        ' The matrix row uses course 0, so the subject belongs to no real course.
        DadosImpressoes.Disciplina(606000, "I6-Português") : DadosImpressoes.Matriz(606000, 0, 606000) : DadosImpressoes.Oferta(606000, 606000, 606000)
        Dim nomes = {"I6-Rui Pedro Sousa", "I6-Ana Maria Lopes", "I6-Eva", "I6-Zé Dias", "I6-Bruno Reis", "I6-Carla Sá", "I6-Olga Vaz"}
        For i = 0 To 6
            ' Process numbers fall as class numbers rise: class number 1 has 60690 and class
            ' number 7 has 60684. Ordering by process number therefore reverses class order.
            DadosImpressoes.Aluno(606000 + i, nomes(i), 60690 - i)
            DadosImpressoes.Matricula(606000 + i, 606000 + i, i + 1)
            DadosImpressoes.Linha(606000 + i, 606000 + i, 606000)
        Next
        ' Only student 606001, class number 2, gets a photo. The other places are expected to show
        ' DBNull.
        DadosImpressoes.Novo("I_Imagem (PK_Imagem, FK_Aluno, Imagem)", 606001, New Byte() {1, 2, 3})

        Dim mapa = imp.ImprimirMapa039(606000, False, False)

        ' Seven students at six places per row need two rows. The 24 columns spread evenly over
        ' the six places.
        Assert.Equal(2, mapa.Rows.Count)
        Assert.Equal(24, mapa.Columns.Count)
        Assert.Equal({1, 2, 3, 4, 5, 6}, Enumerable.Range(1, 6).Select(Function(x) CInt(mapa.Rows(0)("NumAluno_" & x))).ToArray())
        ' The short name is the first and last word. A one-word name is expected to appear twice,
        ' since its first and last word are the same.
        Assert.Equal({"I6-Rui Sousa", "I6-Ana Lopes", "I6-Eva I6-Eva"}, {mapa.Rows(0)("NomeAluno_1"), mapa.Rows(0)("NomeAluno_2"), mapa.Rows(0)("NomeAluno_3")})
        Assert.Equal(New Byte() {1, 2, 3}, mapa.Rows(0)("Foto_2"))
        Assert.Equal(DBNull.Value, mapa.Rows(0)("Foto_1"))
        ' The unused places of the last row hold 0 and an empty name, not DBNull.
        Assert.Equal({7, 0}, {mapa.Rows(1)("NumAluno_1"), mapa.Rows(1)("NumAluno_2")})
        Assert.Equal({"I6-Olga Vaz", ""}, {mapa.Rows(1)("NomeAluno_1"), mapa.Rows(1)("NomeAluno_6")})

        Dim porProcesso = imp.ImprimirMapa039(606000, True, False)
        ' With the first flag set, the numbers shown are process numbers in ascending order,
        ' starting from the lowest, 60684.
        Assert.Equal({60684, 60685, 60686}, Enumerable.Range(1, 3).Select(Function(x) CInt(porProcesso.Rows(0)("NumAluno_" & x))).ToArray())
        Dim alfabetica = imp.ImprimirMapa039(606000, True, True)
        Assert.Equal({"I6-Ana Lopes", "I6-Bruno Reis", "I6-Carla Sá", "I6-Eva I6-Eva", "I6-Olga Vaz", "I6-Rui Sousa"}, Enumerable.Range(1, 6).Select(Function(x) CStr(alfabetica.Rows(0)("NomeAluno_" & x))).ToArray())
        ' The first name alphabetically belongs to class number 2, whose process number is 60689,
        ' which shows the number moves with its student.
        Assert.Equal(60689, alfabetica.Rows(0)("NumAluno_1"))
    End Sub

    ''' <summary>J67: a student's absence notice, per subject in name order: periods, unjustified ones and the dated letters; other enrolment lines, situation 5 and other dates are left out.</summary>
    <Fact>
    Public Sub J67_ComunicadoDeFaltasPorDisciplina()
        Database.Exec("INSERT INTO D_TipoFalta (PK_TipoFalta, Letra, TipoFalta) VALUES (606110, 'I', '2'), (606111, 'J', '1')")
        DadosImpressoes.Turma(606110, 2608, "I6-C")
        For i = 0 To 2
            DadosImpressoes.Disciplina(606110 + i, {"I6-Química C", "I6-Biologia C", "I6-Anulada C"}(i)) : DadosImpressoes.Matriz(606110 + i, 0, 606110 + i) : DadosImpressoes.Oferta(606110 + i, 606110, 606110 + i)
        Next
        ' The student has two enrolments, and the notice below is asked for enrolment 606110.
        DadosImpressoes.Aluno(606110, "I6-Vera Gil", 61110) : DadosImpressoes.Matricula(606110, 606110, 1) : DadosImpressoes.Matricula(606111, 606110, 2)
        DadosImpressoes.Linha(606110, 606110, 606110) : DadosImpressoes.Linha(606111, 606110, 606111) : DadosImpressoes.Linha(606112, 606110, 606112, 5) : DadosImpressoes.Linha(606113, 606111, 606110)
        DadosImpressoes.Falta(606110, 606110, #10/5/2608#, 606110, 606110) : DadosImpressoes.Falta(606111, 606110, #10/7/2608#, 606111) : DadosImpressoes.Falta(606112, 606111, #10/6/2608#, 606110)
        DadosImpressoes.Falta(606113, 606110, #12/1/2608#, 606110) : DadosImpressoes.Falta(606114, 606112, #10/6/2608#, 606110) : DadosImpressoes.Falta(606115, 606113, #10/6/2608#, 606110)

        ' The range covers October only, which decides which of the absences above are counted.
        Dim comunicado = imp.ImprimirComunicadoFaltasAluno(606110, 606110, #10/1/2608#, #10/31/2608#)

        ' Subjects come in name order. Each period is listed separately with its day and its
        ' letter in brackets, joined by " ; ", so a day with two periods appears twice.
        Assert.Equal({"I6-Biologia C|1|1|06/10/2608[I]",
                      "I6-Química C|3|2|05/10/2608[I] ; 05/10/2608[I] ; 07/10/2608[J]"}, Linhas(comunicado, "Disciplina", "TotalFaltas", "FaltasInjustificadas", "DiasFaltas"))
        ' A subject name with an apostrophe.
        Database.Exec("UPDATE C_Disciplina SET NomeExtenso = @p0 WHERE PK_Disciplina = 606111", "I6-Biologia d'C")
        ' Only the name changes, so the apostrophe does not disturb how the notice finds or groups
        ' the subject's absences.
        Assert.Equal({"I6-Biologia d'C|1|1|06/10/2608[I]", "I6-Química C|3|2|05/10/2608[I] ; 05/10/2608[I] ; 07/10/2608[J]"},
                     Linhas(imp.ImprimirComunicadoFaltasAluno(606110, 606110, #10/1/2608#, #10/31/2608#), "Disciplina", "TotalFaltas", "FaltasInjustificadas", "DiasFaltas"))
    End Sub

    ''' <summary>J69: a class's summaries in the range, newest first, with the absent students' process numbers, the shift of a split subject and the year label; by teacher and by subject.</summary>
    <Fact>
    Public Sub J69_SumariosPorDocenteEPorDisciplinaComFaltas()
        ' This school-year designation is the 11 that appears in the Turma column.
        Database.Exec("INSERT INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (606120, '11')")
        Database.Exec("INSERT INTO D_TipoFalta (PK_TipoFalta, Letra, TipoFalta) VALUES (606120, 'I', '2')")
        ' Two lesson-period rows carry Tempo 1 and 2. An absence is matched to a summary through
        ' this number.
        Database.Exec("INSERT INTO D_AnoLectivoTempoLectivo (PK_AnoLectivoTempoLectivo, Tempo) VALUES (606120, 1), (606121, 2)")
        DadosImpressoes.Turma(606120, 2609, "I6-D", fkAno:=606120)
        DadosImpressoes.Disciplina(606120, "I6-Física D") : DadosImpressoes.Matriz(606120, 0, 606120) : DadosImpressoes.Oferta(606120, 606120, 606120)
        DadosImpressoes.Disciplina(606121, "I6-Inglês D") : DadosImpressoes.Matriz(606121, 0, 606121) : DadosImpressoes.Oferta(606121, 606120, 606121)
        ' A second shift of Inglês, numbered 2. The summary given on it is expected to show "(T2)"
        ' after the subject name.
        Database.Exec("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (606122, 606121, 2)")
        DadosImpressoes.Professor(606120, "I6-Prof Lia") : DadosImpressoes.Professor(606121, "I6-Prof Vasco")
        Dim sumario = "INSERT INTO P_ProfessorSumario (FK_Professor, FK_Disciplina, FK_OfertaTurno, DataSumario, FK_TempoLectivo, NumeroSumario, DescricaoSumario, FK_Turma) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 606120)"
        Database.Exec(sumario, 606120, 606120, 606120, #10/6/2609#, 606120, 1, "I6-Forças") : Database.Exec(sumario, 606120, 606120, 606120, #10/8/2609#, 606121, 2, "I6-Energia")
        ' The November summary is outside the October range and is expected on no list.
        Database.Exec(sumario, 606121, 606121, 606122, #10/8/2609#, 606120, 1, "I6-Verbs") : Database.Exec(sumario, 606120, 606120, 606120, #11/20/2609#, 606120, 3, "I6-Fora")
        DadosImpressoes.Aluno(606120, "I6-Sara Luz", 61120) : DadosImpressoes.Matricula(606120, 606120, 1) : DadosImpressoes.Linha(606120, 606120, 606120)
        DadosImpressoes.Aluno(606121, "I6-Tiago Mar", 61121) : DadosImpressoes.Matricula(606121, 606121, 2) : DadosImpressoes.Linha(606121, 606121, 606120) : DadosImpressoes.Linha(606122, 606121, 606122)
        ' Worked matching: on the day of the Física period-2 summary, student 606120's absence is
        ' in period 1 and is not listed. Student 606121's period-2 absence on Física is listed,
        ' and his absence on Inglês shift 2 in period 1 lists him under the Inglês summary.
        DadosImpressoes.Falta(606120, 606120, #10/6/2609#, 606120) : DadosImpressoes.Falta(606121, 606120, #10/8/2609#, 606120) : DadosImpressoes.Falta(606122, 606122, #10/8/2609#, 606120)
        DadosImpressoes.Falta(606123, 606121, #10/8/2609#) : DadosImpressoes.Novo("M_TempoTipoFalta (PK_TempoTipoFalta, FK_LinhaMatriculaFalta, FK_TipoFalta, Tempo)", 606123, 606120, 2)

        ' The fourth argument 0 asks for every teacher of the class.
        Dim docente = imp.ImprimirSumariosDocente(606120, #10/1/2609#, #10/31/2609#, 0, False)

        ' Summaries come newest first. The Tempo column shows the lesson period's number, and
        ' FaltasAlunos holds the process numbers of the matching absences.
        Assert.Equal({"08/10/2609|I6-Física D|I6-Prof Lia|2|2|I6-Energia|61121|2(11) I6-D",
                      "08/10/2609|I6-Inglês D (T2)|I6-Prof Vasco|1|1|I6-Verbs|61121|2(11) I6-D",
                      "06/10/2609|I6-Física D|I6-Prof Lia|1|1|I6-Forças|61120|2(11) I6-D"}, Linhas(docente, "Data", "Disciplina", "Docente", "NumSumario", "Tempo", "TextoSumario", "FaltasAlunos", "Turma"))
        ' Filtering on teacher 606121 leaves only his Inglês summary.
        Assert.Equal({"I6-Verbs"}, Linhas(imp.ImprimirSumariosDocente(606120, #10/1/2609#, #10/31/2609#, 606121, False), "TextoSumario"))
        ' By subject, only Física's summaries are expected, still newest first, and the period
        ' number moves to a NumTempo column.
        Dim disciplina = imp.ImprimirSumariosDisciplina(606120, #10/1/2609#, #10/31/2609#, 606120, False)
        Assert.Equal({"I6-Prof Lia|I6-Física D|2(11) I6-D|08/10/2609|2|2|I6-Energia|61121", "I6-Prof Lia|I6-Física D|2(11) I6-D|06/10/2609|1|1|I6-Forças|61120"},
                     Linhas(disciplina, "Docente", "Disciplina", "Turma", "Data", "NumSumario", "NumTempo", "TextoSumario", "FaltasAlunos"))
        ' Subject 0 lists every summary of the class in the range, three in October.
        Assert.Equal(3, imp.ImprimirSumariosDisciplina(606120, #10/1/2609#, #10/31/2609#, 0, False).Rows.Count)
        ' A summary whose lesson period has no Tempo stored is listed, with no absences.
        Database.Exec("INSERT INTO D_AnoLectivoTempoLectivo (PK_AnoLectivoTempoLectivo, Tempo) VALUES (606122, NULL)")
        Database.Exec(sumario, 606120, 606120, 606120, #12/3/2609#, 606122, 4, "I6-Sem tempo") : DadosImpressoes.Falta(606124, 606120, #12/3/2609#, 606120)
        ' The absence recorded on that day is not matched, so FaltasAlunos is empty while the
        ' summary is still listed.
        Assert.Equal({"03/12/2609|I6-Sem tempo|"}, Linhas(imp.ImprimirSumariosDocente(606120, #12/1/2609#, #12/31/2609#, 0, False), "Data", "TextoSumario", "FaltasAlunos"))
    End Sub

    ''' <summary>J71: the students of a school year with modules below 10 in the situation, a column per subject in curricular order, names sorted; other situations, passed modules and other years are left out.</summary>
    <Fact>
    Public Sub J71_AlunosPorRegimeComModulosEmFalta()
        ' Class 606131 keeps the default school-year id 14, unlike 606130, so its students are a
        ' different year.
        DadosImpressoes.Turma(606130, 2610, "I6-E", fkAno:=606130) : DadosImpressoes.Turma(606131, 2610, "I6-F")
        ' Mat has curricular order 2, and Port, added below with order 1, comes before it in the
        ' column list even though it has no offer.
        DadosImpressoes.Disciplina(606130, "I6-Mat E", "I6ME") : DadosImpressoes.Matriz(606130, 0, 606130, 0, 2) : DadosImpressoes.Oferta(606130, 606130, 606130) : DadosImpressoes.Oferta(606131, 606131, 606130)
        DadosImpressoes.Disciplina(606131, "I6-Port E", "I6PE") : DadosImpressoes.Matriz(606131, 0, 606131, 0, 1)
        Dim modulo = "M_HabilitacoesRecorrenteDisciplinasModulos (PK_HabilitacoesRecorrenteDisciplinasModulos, FK_HabilitacoesRecorrenteDisciplinas, FK_Modulo, Nota, FK_Situacao)"
        For Each a In {New Object() {606130, "I6-Xavier Ramos", 606130}, New Object() {606131, "I6-Beatriz Dinis", 606130}, New Object() {606132, "I6-Caio Fora", 606131}}
            ' Process numbers are the ids minus 545000, e.g. 606130 gives 61130. Student 606132's
            ' line is on the other year's class.
            DadosImpressoes.Aluno(a(0), a(1), a(0) - 545000) : DadosImpressoes.Matricula(a(0), a(0), 1) : DadosImpressoes.Linha(a(0), a(0), a(2))
            DadosImpressoes.Habilitacao(a(0), a(0)) : DadosImpressoes.HabDisciplina(a(0), a(0), 606130)
        Next
        DadosImpressoes.HabDisciplina(606133, 606130, 606131)
        ' Each array holds the record, module, grade and situation. Record 606130 has module 1
        ' with no grade, 3 graded 8 and 2 graded 14, all in situation 606130, and module 4 in
        ' situation 1. Record 606133 is its Port subject with module 2 graded 0.
        For Each m In {New Object() {606130, 1, DBNull.Value, 606130}, New Object() {606130, 3, 8, 606130}, New Object() {606130, 2, 14, 606130}, New Object() {606130, 4, DBNull.Value, 1},
                       New Object() {606133, 2, 0, 606130}, New Object() {606131, 5, DBNull.Value, 606130}, New Object() {606132, 6, DBNull.Value, 606130}}
            DadosImpressoes.Novo(modulo, m)
        Next

        ' The arguments are the school-year id, the situation and the lective year.
        Dim paginas = imp.DaListaAlunosPorRegime(606130, 606130, 2610)

        Assert.Equal(1, paginas.Count)
        ' The columns follow curricular order, so Port's sigla comes before Mat's.
        Assert.Equal({"I6PE", "I6ME"}, paginas(0).ListaSiglas)
        ' Worked: student 606130's Mat cell lists modules 1 and 3, leaving out module 2 (graded
        ' 14) and module 4 (other situation). His Port cell shows module 2, since a grade of 0 is
        ' counted as missing. Student 606131 has only Mat module 5, and student 606132 is absent.
        ' Rows are sorted by name.
        Assert.Equal({"61131|I6-Beatriz Dinis||5", "61130|I6-Xavier Ramos|2|13"}, paginas(0).Tabela.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Take(4))).ToArray())
    End Sub

    ''' <summary>J70: the behaviour records of a class, and of one enrolment; a record whose teacher is unknown is left out.</summary>
    <Fact>
    Public Sub J70_ComportamentoDaTurmaEDaMatricula()
        DadosImpressoes.Turma(606010, 2601, "I6-B")
        DadosImpressoes.Disciplina(606010, "I6-Física") : DadosImpressoes.Disciplina(606011, "I6-Inglês")
        DadosImpressoes.Aluno(606010, "I6-Luís Alves", 61010) : DadosImpressoes.Aluno(606011, "I6-Marta Cruz", 61011)
        DadosImpressoes.Matricula(606010, 606010, 1) : DadosImpressoes.Matricula(606011, 606011, 2)
        DadosImpressoes.Professor(606010, "I6-Prof Teresa") : DadosImpressoes.Professor(606011, "I6-Prof Nuno")
        ' Every record is placed in class 606010 with degree 1. The columns bound are key,
        ' enrolment, subject, teacher, date and text.
        Dim sql = "INSERT INTO M_MatriculaComportamentoAluno (PK_MatriculaComportamentoAluno, FK_Matricula, FK_Disciplina, FK_Professor, FK_Turma, Data, Comportamento, Grau) VALUES (@p0, @p1, @p2, @p3, 606010, @p4, @p5, 1)"
        Database.Exec(sql, 606010, 606010, 606010, 606010, #3/2/2601#, "Conversa")
        Database.Exec(sql, 606011, 606011, 606011, 606011, #3/5/2601#, "Atraso")
        ' Teacher 606999 does not exist, so this record is expected to drop out.
        Database.Exec(sql, 606012, 606011, 606010, 606999, #3/6/2601#, "Sem professor")

        ' DataTable.Select with an empty filter and "Data" as the sort returns all rows ordered by
        ' date.
        Dim turma = imp.ImprimirComportamentoAluno(0, 606010).Select("", "Data")

        Assert.Equal(2, turma.Length)
        ' Docente shows the teacher's short name, the last word stored by
        ' DadosImpressoes.Professor.
        Assert.Equal({"I6-Luís Alves", "Teresa", "I6-Física", "Conversa"}, {turma(0)("Aluno"), turma(0)("Docente"), turma(0)("Disciplina"), turma(0)("TextoComportamento")})
        Assert.Equal({61010, 61011}, turma.Select(Function(r) CInt(r("NumProcesso"))).ToArray())
        Assert.Equal(#3/5/2601#, turma(1)("Data"))
        ' Given an enrolment, only its own record is expected, even though the class id passed
        ' matches no class.
        Dim matricula = imp.ImprimirComportamentoAluno(606011, 999999)
        Assert.Equal({"Atraso"}, matricula.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("TextoComportamento"))).ToArray())
    End Sub

    ''' <summary>J79: the four report logos of a school, as images, as bytes and as image-handler readers.</summary>
    <Fact>
    Public Sub J79_LogotiposDaEscola()
        Dim png = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAIAAAABCAIAAAB7QOjdAAAADUlEQVR4nGP4z8AARAAI/gH/xp559wAAAABJRU5ErkJggg==")
        ' The columns given are school, school logo, ministry logo, labour-ministry logo, social
        ' fund logo and the right-side flag. The social fund logo is NULL and the school logo is
        ' placed on the left (False).
        DadosImpressoes.Novo("I_LogotiposRelatoriosRecorrente (PK_LogotiposRelatoriosRecorrente, FK_Escola, LogotipoEscola, LogotipoMinisterio, LogotipoMinisterioTrabalho, LogotipoFundoSocialEuropeu, LogotipoEscolaDireita)", 601, png, New Byte() {2}, New Byte() {3}, DBNull.Value, False)
        Dim servico As New ImagensService()

        Dim bytes = servico.DaLogotiposRelatoriosByte(601)
        ' The byte form hands back the stored bytes as they are, whether or not they form an
        ' image.
        Assert.Equal({png, New Byte() {2}, New Byte() {3}}, {bytes.Logotipo_Escola, bytes.Logotipo_ME, bytes.Logotipo_MT})
        Assert.Null(bytes.Logotipo_FSE)
        Assert.False(bytes.LogotipoEscola_Direita)

        ' Declared As Object so the properties below are resolved late-bound.
        Dim imagens As Object = servico.DaLogotiposRelatorios(601)
        Assert.Equal(2, imagens.Logotipo_Escola.Width)
        ' The single byte stored for the ministry logo is not an image, so it comes back Nothing.
        ' Only the real image bytes become an image with a width.
        Assert.Null(imagens.Logotipo_ME)
        Assert.Null(imagens.Logotipo_FSE)

        Dim leitores = {servico.DaFotoLogotipoEscola(601), servico.DaFotoLogotipoMinisterioEducacao(601), servico.DaFotoLogotipoMinisterioTrabalho(601), servico.DaFotoLogotipoFundoSocialEuropeu(601)}
        Dim conteudos As New List(Of Object)
        ' Each reader is disposed by Using after its one row is read.
        For Each r In leitores
            Using r
                Assert.True(r.Read())
                ' ContentType is expected empty for every logo.
                Assert.Equal("", r("ContentType"))
                conteudos.Add(r("Content"))
            End Using
        Next
        ' The NULL social fund logo arrives as DBNull.Value through the reader, whereas the byte
        ' form above gave Nothing.
        Assert.Equal({png, New Byte() {2}, New Byte() {3}, DBNull.Value}, conteudos.ToArray())
    End Sub

    ''' <summary>A school without a logo row gets empty logos with the school logo on the right, and empty readers.</summary>
    <Fact>
    Public Sub LogotiposDeEscolaSemRegistoFicamVazios()
        Dim servico As New ImagensService()
        ' School 619 has no logo row in this file's data.
        Dim bytes = servico.DaLogotiposRelatoriosByte(619)
        Assert.Equal(New Byte()() {Nothing, Nothing, Nothing, Nothing}, {bytes.Logotipo_Escola, bytes.Logotipo_ME, bytes.Logotipo_MT, bytes.Logotipo_FSE})
        ' With no row, the school logo defaults to the right side, the opposite of the value
        ' stored in J79.
        Assert.True(bytes.LogotipoEscola_Direita)
        Assert.True(servico.DaLogotiposRelatorios(619).LogotipoEscola_Direita)
        Using r = servico.DaFotoLogotipoEscola(619)
            ' The reader has no row to read, rather than a row of NULLs.
            Assert.False(r.Read())
        End Using
    End Sub

    ''' <summary>J72: the subjects a teacher may print, the module list, the grading dates, and the subjects of unofficial courses.</summary>
    <Fact>
    Public Sub J72_ListasDeDisciplinasModulosEDatasParaImpressao()
        DadosImpressoes.Professor(606020, "I6-Prof Dora") : DadosImpressoes.Professor(606021, "I6-Prof Hélio")
        ' Teacher 606020 directs the class, and the listing below relies on that.
        DadosImpressoes.Turma(606020, 2606, "I6-G", director:=606020)
        ' An unofficial course, so its subjects appear in DaListaDisciplinasEmCursoNaoOficial.
        DadosImpressoes.Curso(606020, False)
        ' Geografia's sigla is empty, and the list below is expected to show its full name in
        ' place of the sigla.
        DadosImpressoes.Disciplina(606020, "I6-História", "I6H") : DadosImpressoes.Disciplina(606021, "I6-Geografia", "")
        ' História has two matrix rows, group 0 and group 21. Geografia is in group 24.
        DadosImpressoes.Matriz(606020, 606020, 606020) : DadosImpressoes.Matriz(606021, 606020, 606021, 24) : DadosImpressoes.Matriz(606022, 606020, 606020, 21)
        DadosImpressoes.Oferta(606020, 606020, 606020) : DadosImpressoes.Oferta(606021, 606020, 606021)
        ' Teacher 606021 teaches only the Geografia shift.
        DadosImpressoes.ProfessorTurno(606020, 606021, 606021)
        DadosImpressoes.Aluno(606020, "I6-Rita Paz", 62020) : DadosImpressoes.Matricula(606020, 606020, 1)
        DadosImpressoes.Linha(606020, 606020, 606020) : DadosImpressoes.Linha(606021, 606020, 606021)
        ' The distribution rows give História group 0 for years 10 and 11, and group 21 for year
        ' 11.
        For Each m In {New Integer() {606020, 10}, New Integer() {606020, 11}, New Integer() {606022, 11}}
            DadosImpressoes.Novo("C_DistribuicaoCurricular (PK_DistribuicaoCurricular, FK_MatrizCurricular, Ano)", m(0), m(1))
        Next
        DadosImpressoes.Habilitacao(606020, 606020) : DadosImpressoes.HabDisciplina(606020, 606020, 606020)
        ' Module 1 of História is graded three times on two days, and module 2 once.
        DadosImpressoes.HabModulo(606020, 1, 12, #11/20/2606#) : DadosImpressoes.HabModulo(606020, 1, 9, #10/5/2606#) : DadosImpressoes.HabModulo(606020, 1, 15, #10/5/2606#) : DadosImpressoes.HabModulo(606020, 2, 10, #12/1/2606#)

        Dim nomes = Function(t As DataTable) t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NomeExtenso"))).OrderBy(Function(n) n).ToArray()
        ' A teacher sees only the subjects he teaches. The director, and teacher 0, see every
        ' subject of the class.
        Assert.Equal({"I6-Geografia"}, nomes(imp.DaListaDisciplinasImp(606020, 606021)))
        Assert.Equal({"I6-Geografia", "I6-História"}, nomes(imp.DaListaDisciplinasImp(606020, 606020)))
        Assert.Equal({"I6-Geografia", "I6-História"}, nomes(imp.DaListaDisciplinasImp(606020, 0)))

        Dim modulos = imp.DaListaModulosDisciplina(606020)
        ' Six module names are expected for História and none for Geografia.
        Assert.Equal(Enumerable.Range(1, 6).Select(Function(i) "Mod. " & i).ToArray(), modulos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Mod"))).ToArray())
        Assert.Equal(0, imp.DaListaModulosDisciplina(606021).Rows.Count)

        Dim datas = imp.DaListaDatasComAvaliacoes(606020, 1)
        ' Module 1 has three grades on two days, and each day is expected once, in ascending
        ' order.
        Assert.Equal({#10/5/2606#, #11/20/2606#}, datas.Rows.Cast(Of DataRow).Select(Function(r) CDate(r(0))).ToArray())

        Dim naoOficiais = imp.DaListaDisciplinasEmCursoNaoOficial().Where(Function(d) d.IDDisc >= 606020 AndAlso d.IDDisc <= 606021).OrderBy(Function(d) d.IDDisc).ToList()
        ' Chave joins the subject id and the group id, e.g. 606021 and 24 give "60602124".
        Assert.Equal({"6060200", "60602124"}, naoOficiais.Select(Function(d) d.Chave).ToArray())
        Assert.Equal({"I6H", "I6-Geografia"}, naoOficiais.Select(Function(d) d.Sigla).ToArray())
        Assert.Equal({0, 24}, naoOficiais.Select(Function(d) d.IDGrupo).ToArray())
        ' With True, the Sigla field holds the full name, even for a subject that has a sigla.
        Assert.Contains(imp.DaListaDisciplinasEmCursoNaoOficial(True), Function(d) d.IDDisc = 606020 AndAlso d.Sigla = "I6-História")

        ' Geografia of term 1: Rita's module 1 (enrolment grade 0, an alinea), Bela transferred; module 1 is FK_ModuloDisciplina 12 in the other version's layout.
        Database.Exec("INSERT INTO D_Alineas (PK_Alinea, Sigla, Descricao) VALUES (606020, 'I6Y', 'I6-Dispensa')")
        ' Student 606022's Geografia line is in situation 3, dated inside the term, which the
        ' lists below show as TR.
        DadosImpressoes.Aluno(606022, "I6-Bela Sá", 62022) : DadosImpressoes.Matricula(606022, 606022, 2) : DadosImpressoes.Linha(606022, 606022, 606021, 3, #10/20/2606#) : DadosImpressoes.Habilitacao(606022, 606022)
        ' Two Geografia records. The first belongs to student 606020: module 1 with grade 0 and
        ' alinea 606020, and enrolment grade 0. The second belongs to 606022: grade 11 and no
        ' alinea. Both get module 2 graded 13 and an empty module 3.
        For Each h In {New Object() {606021, 606020, 0, 606020, #10/30/2606#}, New Object() {606022, 606022, 11, 0, #10/10/2606#}}
            Database.Exec("INSERT INTO M_HabilitacoesRecorrenteDisciplinas (PK_HabilitacoesRecorrenteDisciplinas, FK_HabilitacoesRecorrente, FK_Disciplina, FK_DisciplinaDisciplina) VALUES (@p0, @p1, 606021, 606021)", h(0), h(1))
            DadosImpressoes.Novo("M_HabilitacoesRecorrenteDisciplinasModulos (PK_HabilitacoesRecorrenteDisciplinasModulos, FK_HabilitacoesRecorrenteDisciplinas, FK_Modulo, FK_ModuloDisciplina, Nota, FK_Alinea, DataNota)", h(0), 1, 12, h(2), h(3), h(4))
            DadosImpressoes.HabModulo(h(0), 2, 13, #1/10/2607#) : DadosImpressoes.HabModulo(h(0), 3, Nothing, Nothing)
            DadosImpressoes.Novo("M_LinhaMatriculaModulo (PK_LinhaMatriculaModulo, FK_LinhaMatricula, FK_Modulo, Nota)", h(0), 1, h(2))
        Next
        ' Student 606020's Geografia absences: periods of types 1 and 4 on one day, one type-2
        ' period in November, and one in the next year.
        DadosImpressoes.Falta(606020, 606021, #10/10/2606#, 1, 4) : DadosImpressoes.Falta(606021, 606021, #11/10/2606#, 2) : DadosImpressoes.Falta(606022, 606021, #1/10/2607#, 1)

        Dim colunas = {"Numero", "Nome", "Classificacao", "Faltas", "Legenda"}
        ' Worked: only the first absence falls before the end date passed, giving 2 periods. The
        ' grade 0 with an alinea is shown as the alinea's sigla, and the legend explains it.
        Assert.Equal({"62020|I6-Rita Paz|I6Y|2|I6Y - I6-Dispensa; "}, Linhas(imp.ListaAvaliacoesParaImpresso(606021, 1, #10/30/2606#, #9/15/2606#, 606020), colunas))
        Dim geografia As New DTODisciplinaParaImpressao("60602124", 606021, 24, 606021, 606020, "", 0)
        Dim esperado = {"1|I6-Rita Paz|I6Y|3|1|I6Y - I6-Dispensa; ", "2|I6-Bela Sá|TR|0|1|I6Y - I6-Dispensa; "}
        colunas = {"Numero", "Nome", "Classificacao", "Faltas", "Modulo", "Legenda"}
        ' With the range running to December, the November period adds one to give 3. The
        ' transferred student shows TR and 0 absences.
        Assert.Equal(esperado, Linhas(imp.DaListaAvaliacoesAlunos(geografia, 606020, True, 1, 2606, #9/15/2606#, #12/31/2606#, True, New List(Of Integer) From {1, 3}), colunas))
        Assert.Equal(esperado, Linhas(imp.DaListaAvaliacoesAlunosComNegativas(geografia, 606020, True, 1, 2606, #9/15/2606#, #12/31/2606#, True, New List(Of Integer) From {1, 3}), colunas))
        ' With the flag False and only module 3 asked for, only the transferred student is
        ' expected.
        Assert.Equal({"I6-Bela Sá"}, Linhas(imp.DaListaAvaliacoesAlunosComNegativas(geografia, 606020, True, 1, 2606, #9/15/2606#, #12/31/2606#, False, New List(Of Integer) From {3}), "Nome"))
    End Sub

    ''' <summary>Rows of the class grade sheet: three students, two subjects, grades, absences, an alinea and a transfer.</summary>
    Private Function PautaR18() As List(Of DTODisciplinasDaTurma)
        ' The DTO list is returned on every call, but the rows below are inserted only once.
        Dim lista = New List(Of DTODisciplinasDaTurma) From {
            New DTODisciplinasDaTurma(606030, 606030, 0, "I6-Mat A", 60, 1, 0, 606030, 1, "", 0),
            New DTODisciplinasDaTurma(606031, 606031, 0, "I6-Port B", 60, 1, 0, 606031, 2, "", 0)}
        ' This early return lets both grade-sheet tests call PautaR18 without inserting the same
        ' keys twice.
        If Database.Query("SELECT 1 FROM M_Turma WHERE PK_Turma = 606030").Rows.Count > 0 Then Return lista
        DadosImpressoes.Turma(606030, 2602, "I6-R", fkAno:=14)
        ' The lective-year row gives the term boundaries. Term 2 start, term 3 start and term 3
        ' end decide which module belongs to a term.
        DadosImpressoes.Novo("D_AnoLectivo (PK_AnoLectivo, Ano, FK_Escola, P2DataInicio, P3DataInicio, P3DataFim)", 2602, 602, #1/5/2603#, #4/10/2603#, #6/20/2603#)
        DadosImpressoes.Disciplina(606030, "I6-Mat A") : DadosImpressoes.Disciplina(606031, "I6-Port B")
        DadosImpressoes.Matriz(606030, 0, 606030) : DadosImpressoes.Matriz(606031, 0, 606031)
        DadosImpressoes.Oferta(606030, 606030, 606030) : DadosImpressoes.Oferta(606031, 606030, 606031)
        Database.Exec("INSERT INTO D_Alineas (PK_Alinea, Sigla, Descricao) VALUES (606030, 'I6X', 'I6-Anulada')")
        Dim lmm = "M_LinhaMatriculaModulo (PK_LinhaMatriculaModulo, FK_LinhaMatricula, FK_Modulo, Nota)"
        ' Artur (class number 2): module grades of Mat A, an alinea in Port B, absences in and before the range.
        DadosImpressoes.Aluno(606030, "I6-Artur Cunha", 63030) : DadosImpressoes.Matricula(606030, 606030, 2)
        DadosImpressoes.Linha(606030, 606030, 606030) : DadosImpressoes.Linha(606031, 606030, 606031)
        ' Three enrolment modules with no grade for Mat.
        For m = 1 To 3 : DadosImpressoes.Novo(lmm, 606030, m, DBNull.Value) : Next
        DadosImpressoes.Habilitacao(606030, 606030) : DadosImpressoes.HabDisciplina(606030, 606030, 606030) : DadosImpressoes.HabDisciplina(606031, 606030, 606031)
        ' Mat modules: 14 in term 1, 12 in term 2, and module 3 with 0 and no date.
        DadosImpressoes.HabModulo(606030, 1, 14, #11/10/2602#) : DadosImpressoes.HabModulo(606030, 2, 12, #2/10/2603#) : DadosImpressoes.HabModulo(606030, 3, 0, Nothing)
        ' Port's single module is graded 0 with alinea 606030, which shows as I6X.
        DadosImpressoes.HabModulo(606031, 1, 0, #12/1/2602#, 606030)
        ' Two type-1 periods on one day, one type-4 period, and one type-1 period before the range
        ' start.
        DadosImpressoes.Falta(606030, 606030, #10/5/2602#, 1, 1) : DadosImpressoes.Falta(606031, 606030, #10/6/2602#, 4) : DadosImpressoes.Falta(606032, 606030, #8/1/2602#, 1)
        ' Bruno (class number 1): a negative grade in the enrolment module, transferred out of Port B.
        DadosImpressoes.Aluno(606031, "I6-Bruno Dias", 63031) : DadosImpressoes.Matricula(606031, 606031, 1)
        DadosImpressoes.Linha(606032, 606031, 606030) : DadosImpressoes.Linha(606033, 606031, 606031, 3, #10/20/2602#)
        ' The enrolment module 1 grade of 8 is what CF shows for this student when negatives may
        ' be entered.
        DadosImpressoes.Novo(lmm, 606032, 1, 8) : DadosImpressoes.Novo(lmm, 606032, 2, DBNull.Value) : DadosImpressoes.Novo(lmm, 606032, 3, DBNull.Value)
        DadosImpressoes.Habilitacao(606031, 606031) : DadosImpressoes.HabDisciplina(606032, 606031, 606030) : DadosImpressoes.HabDisciplina(606033, 606031, 606031)
        DadosImpressoes.HabModulo(606032, 1, 0, #11/10/2602#) : DadosImpressoes.HabModulo(606032, 2, Nothing, Nothing) : DadosImpressoes.HabModulo(606032, 3, Nothing, Nothing)
        DadosImpressoes.HabModulo(606033, 1, 10, #11/15/2602#)
        ' Carla (class number 3): enrolled, no qualification record.
        DadosImpressoes.Aluno(606032, "I6-Carla Eça", 63032) : DadosImpressoes.Matricula(606032, 606032, 3) : DadosImpressoes.Linha(606034, 606032, 606030)
        Return lista
    End Function

    Private Shared Function Celulas(r As DataRow, Optional n As Integer = 10) As String()
        ' Only the first n cells are compared, 10 by default, enough for two subjects plus the
        ' note and the process number.
        Return r.ItemArray.Take(n).Select(Function(v) CStr(v)).ToArray()
    End Function

    ''' <summary>J73: the class grade sheet of term 1, by class number: FJ/FI/CF per subject, then the note and the process number; and the print's own version.</summary>
    <Fact>
    Public Sub J73_PautaDaTurmaComFaltasNotasEAverbamentos()
        Dim disciplinas = PautaR18()

        ' The arguments are the subjects, the class, term 1, the lective year, the date range and
        ' four flags.
        Dim pauta = New PautaR18Service().DaCenas(disciplinas, 606030, 1, 2602, #9/15/2602#, #12/31/2602#, True, False, False, True)

        Assert.Equal(3, pauta.Rows.Count)
        ' Rows are ordered by class number, so number 1 comes first. The negative enrolment grade
        ' 8 fills Mat's CF. The transfer replaces Port's CF with TR, and the situation and its
        ' date fill the note.
        Assert.Equal({"1", "I6-Bruno Dias", "--", "--", "8", "--", "--", "TR", "Transferido  - 20/10/2602", "63031"}, Celulas(pauta.Rows(0)))
        ' Worked: the type-4 period gives 1 in the first count. The two type-1 periods in range
        ' give 2 in the second. The one before the range is dropped, the term-1 module grade 14 is
        ' CF, and Port's alinea shows as I6X.
        Assert.Equal({"2", "I6-Artur Cunha", "1", "2", "14", "--", "--", "I6X", "", "63030"}, Celulas(pauta.Rows(1)))
        Assert.Equal({"3", "I6-Carla Eça", "--", "--", "--", "--", "--", "--", "", "63032"}, Celulas(pauta.Rows(2)))
        ' The legend is expected on the last row too, though that student has no alinea.
        Assert.Equal("I6X - I6-Anulada; ", pauta.Rows(2)("Legenda"))
        ' The print of the class sheet: the enrolment's module grade when negatives may be entered, else each student's own qualification grade.
        Dim linhas = Function(t As DataTable) t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", Celulas(r))).ToArray()
        ' In this print the note has a single space before the dash, where DaCenas has two.
        Assert.Equal({"1|I6-Bruno Dias|--|--|8|--|--|TR|Transferido - 20/10/2602|63031", "2|I6-Artur Cunha|1|2||--|--|||63030", "3|I6-Carla Eça|--|--||--|--|||63032"},
                     linhas(imp.DaListaAvaliacoesAlunosTurma(disciplinas, 606030, 1, 2602, #9/15/2602#, #12/31/2602#, True, False, False, True)))
        ' Port B's record has a single module, so no module of the term: three dashes, whatever the subject before it had.
        Assert.Equal({"1|I6-Bruno Dias|--|--|--|--|--|--||63031", "2|I6-Artur Cunha|1|2|14|--|--|--||63030"},
                     linhas(imp.DaListaAvaliacoesAlunosTurma(disciplinas, 606030, 1, 2602, #9/15/2602#, #12/31/2602#, True, False, False, False)))
        ' Another class of the year: Diana's Mat A line changed class (situation 10) before the term's end; her cells stay in their columns.
        DadosImpressoes.Turma(606035, 2602, "I6-R2") : DadosImpressoes.Oferta(606035, 606035, 606030)
        DadosImpressoes.Aluno(606035, "I6-Diana Reis", 63035) : DadosImpressoes.Matricula(606035, 606035, 1) : DadosImpressoes.Linha(606035, 606035, 606035, 10, #12/1/2602#)
        ' The line changed class before the term's end, so both subjects show dashes and the note
        ' carries "Mudou de Turma" and its date.
        Assert.Equal({"1", "I6-Diana Reis", "--", "--", "--", "--", "--", "--", "Mudou de Turma  - 01/12/2602", "63035"},
                     Celulas(New PautaR18Service().DaCenas(disciplinas, 606035, 1, 2602, #9/15/2602#, #12/31/2602#, True, False, False, True).Rows(0)))
    End Sub

    ''' <summary>Term 2 reads module 2, accumulated absences count before the start, no negatives leaves out students without qualification, order by name.</summary>
    <Fact>
    Public Sub PautaSegundoPeriodoFaltasAcumuladasSemNegativasPorNome()
        Dim disciplinas = PautaR18()

        ' Term 2 with the range ending a day after the start. The second flag makes absences
        ' accumulate up to that point.
        Dim pauta = New PautaR18Service().DaCenas(disciplinas, 606030, 2, 2602, #9/15/2602#, #9/16/2602#, False, True, False, False)

        Assert.Equal(2, pauta.Rows.Count)
        ' Sorting is by name, so class number 2 comes first. Worked: all three type-1 periods,
        ' including the one before term 1, give 3, and the type-4 period gives 1. CF 12 is module
        ' 2's grade.
        Assert.Equal({"2", "I6-Artur Cunha", "1", "3", "12", "--", "--", "", "", "63030"}, Celulas(pauta.Rows(0)))
        ' The transfer still shows, and Mat is dashes since the record has no term-2 grade.
        Assert.Equal({"1", "I6-Bruno Dias", "--", "--", "--", "--", "--", "TR", "Transferido  - 20/10/2602", "63031"}, Celulas(pauta.Rows(1)))
        ' The legend is empty because the only alinea is on module 1, which belongs to term 1.
        Assert.Equal("", pauta.Rows(0)("Legenda"))
    End Sub

    ''' <summary>A 12th-year class (Fk_Ano 16) reads term t in module t + 6 when the qualification has six more modules; an enrolment annulled in every line prints AM and the annulment note.</summary>
    <Fact>
    Public Sub PautaAnoTerminalLeModuloDoBlocoEAnulacao()
        DadosImpressoes.Turma(606040, 2607, "I6-T", fkAno:=16)
        ' The year row sets the term boundaries for lective year 2607.
        DadosImpressoes.Novo("D_AnoLectivo (PK_AnoLectivo, Ano, FK_Escola, P2DataInicio, P3DataInicio, P3DataFim)", 2607, 607, #1/5/2608#, #4/10/2608#, #6/20/2608#)
        DadosImpressoes.Disciplina(606040, "I6-Psicologia") : DadosImpressoes.Matriz(606040, 0, 606040) : DadosImpressoes.Oferta(606040, 606040, 606040)
        DadosImpressoes.Aluno(606040, "I6-Duarte Lima", 64040) : DadosImpressoes.Matricula(606040, 606040, 1) : DadosImpressoes.Linha(606040, 606040, 606040)
        For m = 1 To 3
            DadosImpressoes.Novo("M_LinhaMatriculaModulo (PK_LinhaMatriculaModulo, FK_LinhaMatricula, FK_Modulo)", 606040, m)
        Next
        DadosImpressoes.Habilitacao(606040, 606040) : DadosImpressoes.HabDisciplina(606040, 606040, 606040)
        For m = 1 To 9
            ' Nine modules graded 9 + m, i.e. 10 to 18. Worked: term 2 reads module 2 + 6 = 8,
            ' graded 17, and term 1 reads module 7, graded 16.
            DadosImpressoes.HabModulo(606040, m, 9 + m, #10/15/2607#)
        Next
        ' A line in situation 2 with its date, which the sheet shows as AM with the annulment
        ' note.
        DadosImpressoes.Aluno(606041, "I6-Elsa Moura", 64041) : DadosImpressoes.Matricula(606041, 606041, 2) : DadosImpressoes.Linha(606041, 606041, 606040, 2, #10/1/2607#)
        DadosImpressoes.Habilitacao(606041, 606041) : DadosImpressoes.HabDisciplina(606041, 606041, 606040) : DadosImpressoes.HabModulo(606041, 1, 11, #10/15/2607#)
        Dim disciplinas As New List(Of DTODisciplinasDaTurma) From {New DTODisciplinasDaTurma(606040, 606040, 0, "I6-Psicologia", 60, 1, 0, 606040, 1, "", 0)}
        Dim servico As New PautaR18Service()

        Dim pauta = servico.DaCenas(disciplinas, 606040, 2, 2607, #9/15/2607#, #3/31/2608#, True, False, False, False)

        ' With one subject, seven cells cover the number, the name, FJ, FI, CF, the note and the
        ' process number.
        Assert.Equal({"1", "I6-Duarte Lima", "--", "--", "17", "", "64040"}, Celulas(pauta.Rows(0), 7))
        Assert.Equal({"2", "I6-Elsa Moura", "--", "--", "AM", "Anulou Matricula  - 01/10/2607", "64041"}, Celulas(pauta.Rows(1), 7))
        Assert.Equal("16", servico.DaCenas(disciplinas, 606040, 1, 2607, #9/15/2607#, #3/31/2608#, True, False, False, False).Rows(0)("CF1"))
    End Sub

    ''' <summary>J74: the week's timetable of a class, lessons by period and weekday; a period without a start time is left out.</summary>
    <Fact>
    Public Sub J74_HorarioDaSemanaDaTurma()
        DadosImpressoes.Turma(606050, 2603, "I6-H")
        ' The lective-year row (year 2603, school 603) that the period rows below belong to.
        Database.Exec("INSERT INTO D_AnoLectivo (PK_AnoLectivo, Ano, FK_Escola) VALUES (606050, 2603, 603)")
        ' Period 3 has no start or end time.
        For Each t In {New Object() {1, "08:20", "09:10"}, New Object() {2, "09:10", "10:00"}, New Object() {3, DBNull.Value, DBNull.Value}}
            DadosImpressoes.Novo("D_AnoLectivoTempoLectivo (PK_AnoLectivoTempoLectivo, FK_AnoLectivo, Tempo, HoraInicio, HoraTermo)", 606050, t(0), t(1), t(2))
        Next
        DadosImpressoes.Disciplina(606050, "I6-Matemática", "I6M") : DadosImpressoes.Disciplina(606051, "I6-Português", "I6P") : DadosImpressoes.Disciplina(606052, "I6-Química")
        For i = 0 To 2
            DadosImpressoes.Matriz(606050 + i, 0, 606050 + i) : DadosImpressoes.Oferta(606050 + i, 606050, 606050 + i)
        Next
        ' Two lessons on the first day (periods 1 and 2), one in period 1 on another day that
        ' week, one in period 3, and one in the following week.
        For Each aula In {New Object() {#10/3/2603#, 1, 606050}, New Object() {#10/3/2603#, 2, 606051}, New Object() {#10/5/2603#, 1, 606052}, New Object() {#10/7/2603#, 3, 606050}, New Object() {#10/10/2603#, 1, 606051}}
            DadosImpressoes.Novo("M_HorarioDatas (PK_HorarioDatas, Data, TempoLectivo, FK_OfertaCurricular, FK_Turma)", aula(0), aula(1), aula(2), 606050)
        Next

        ' DaDatasSemana gives the dates of the week containing the day passed, and ImprimirHorario
        ' lays lessons by period and weekday.
        Dim horario = imp.ImprimirHorario(603, 606050, New UtilService().DaDatasSemana(#10/5/2603#), #9/15/2603#, #6/30/2604#)

        Assert.Equal(2, horario.Rows.Count)
        ' The first cell joins the start and end times with CR/LF. Lessons show the sigla, or the
        ' full name when the subject has none.
        Assert.Equal({"08:20" & vbCrLf & "09:10", "I6M", "", "", "", "I6-Química", ""}, horario.Rows(0).ItemArray.Take(7).Select(Function(v) CStr(v)).ToArray())
        Assert.Equal({"09:10" & vbCrLf & "10:00", "I6P", ""}, horario.Rows(1).ItemArray.Take(3).Select(Function(v) CStr(v)).ToArray())
        ' The period-3 lesson appears in no cell, since period 3 gets no row.
        Assert.Equal("", horario.Rows(0)("Disciplina_6Feira"))
    End Sub

    ''' <summary>J75: the biographical record, one row per subject and one block per enrolment by lective year (empty with no enrolment); the information
    ''' sheet has a row per subject of the class with a qualification record: module grades by name, and the absences of types 1 and 4 in the range.</summary>
    <Fact>
    Public Sub J75_RegistoBiograficoEFichaInformacao()
        ' Two enrolments of the same student, with class numbers 1 and 4.
        DadosImpressoes.Aluno(606100, "I6-Paulo Sé", 60100) : DadosImpressoes.Matricula(606100, 606100, 1) : DadosImpressoes.Matricula(606101, 606100, 4)
        ' An id with no enrolment gives an empty table.
        Assert.Equal(0, imp.ImprimeRegistoBiograficoAluno(606109).Rows.Count)

        DadosImpressoes.Turma(606100, 2611, "I6-L", fkAno:=606100)
        DadosImpressoes.Disciplina(606100, "I6-Teatro") : DadosImpressoes.Matriz(606100, 0, 606100) : DadosImpressoes.Oferta(606100, 606100, 606100) : DadosImpressoes.Linha(606100, 606100, 606100)
        DadosImpressoes.Disciplina(606101, "I6-Dança") : DadosImpressoes.Matriz(606101, 0, 606101) : DadosImpressoes.Oferta(606101, 606100, 606101) : DadosImpressoes.Linha(606101, 606100, 606101)
        DadosImpressoes.Habilitacao(606100, 606100) : DadosImpressoes.HabDisciplina(606100, 606100, 606100)
        ' Modules are stored by name in reverse order, and the sheet is expected to put "Mod. 1"
        ' first.
        DadosImpressoes.Novo("M_HabilitacoesRecorrenteDisciplinasModulos (PK_HabilitacoesRecorrenteDisciplinasModulos, FK_HabilitacoesRecorrenteDisciplinas, Nome, Nota)", 606100, "Mod. 2", 9)
        DadosImpressoes.Novo("M_HabilitacoesRecorrenteDisciplinasModulos (PK_HabilitacoesRecorrenteDisciplinasModulos, FK_HabilitacoesRecorrenteDisciplinas, Nome, Nota)", 606100, "Mod. 1", 14)
        ' Worked for the Teatro line in range: two type-1 periods give 2 unjustified, and the
        ' type-4 period gives 1 justified. The type-2 period is not counted, and the December one
        ' is outside the range. Dança has no qualification record and no row.
        DadosImpressoes.Falta(606100, 606100, #10/5/2611#, 1, 1, 4, 2) : DadosImpressoes.Falta(606101, 606100, #12/5/2611#, 1) : DadosImpressoes.Falta(606102, 606101, #10/5/2611#, 1)

        Dim ficha = imp.FichaInformacao(606100, 2611, #9/15/2611#, #11/30/2611#, 606100)

        ' Campo23 and Campo24 hold the grades 14 and 9 in module-name order. Campo25 and Campo31
        ' show dashes where no module exists.
        Assert.Equal({"I6-Paulo Sé|60100|I6-Teatro|Mod. 1|Mod. 9|14|9|--|--|2|1"}, Linhas(ficha, "Nome", "NumProcesso", "Disciplina", "Campo1", "Campo9", "Campo23", "Campo24", "Campo25", "Campo31", "FaltasInjustificadas", "FaltasJustificadas"))

        ' Teatro again the next year (enrolment 606101, given first), with its terms' module grades and final result.
        Database.Exec("INSERT INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao) VALUES (606100, 'I6-10º'), (606101, 'I6-11º')")
        DadosImpressoes.Turma(606101, 2612, "I6-M", fkAno:=606101) : DadosImpressoes.Oferta(606102, 606101, 606100) : DadosImpressoes.Linha(606102, 606101, 606102)
        ' Module grades 12, 13 and 14 feed the three terms of the second block.
        For m = 1 To 3 : DadosImpressoes.Novo("M_LinhaMatriculaModulo (PK_LinhaMatriculaModulo, FK_LinhaMatricula, FK_Modulo, Nota)", 606102, m, 11 + m) : Next
        Database.Exec("UPDATE M_LinhaMatricula SET ClassificacaoFinal = 13 WHERE PK_LinhaMatricula = 606102")

        ' Teatro's second block takes the year label, the class, class number 4, the terms 12, 13
        ' and 14, and the final result 13 from the line. Dança's second block stays empty.
        Dim registo = imp.ImprimeRegistoBiograficoAluno(606100)

        ' Disciplina, then the first two blocks: AnoEscolar, Ano, Turma, NumeroOrdem, the three terms, ResultadoFinal, PK_Matricula.
        Assert.Equal({"I6-Dança|2611/2612|I6-10º|I6-L|1|||||606100|||||||||", "I6-Teatro|2611/2612|I6-10º|I6-L|1|||||606100|2612/2613|I6-11º|I6-M|4|12|13|14|13|606101"},
                     registo.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Take(19))).OrderBy(Function(x) x).ToArray())
    End Sub

    ''' <summary>Class with three subjects, one without hours, and teachers active and not; the pedagogical team's minutes.</summary>
    Private Sub Actas()
        ' This guard lets both minutes tests call Actas in the same run without inserting the same
        ' keys twice.
        If Database.Query("SELECT 1 FROM M_Turma WHERE PK_Turma = 606060").Rows.Count > 0 Then Return
        DadosImpressoes.Turma(606060, 2604, "I6-J")
        DadosImpressoes.Curso(606060, True)
        For Each d In {New Object() {606060, "I6-Artes", 60}, New Object() {606061, "I6-Biologia", 60}, New Object() {606062, "I6-Canto", 0}}
            ' Canto gets workload 0, and each subject's offer order is its id minus 606059, giving
            ' 1 to 3.
            DadosImpressoes.Disciplina(d(0), d(1)) : DadosImpressoes.Matriz(d(0), 606060, d(0)) : DadosImpressoes.Oferta(d(0), 606060, d(0), d(2), d(0) - 606059)
        Next
        DadosImpressoes.Professor(606060, "I6-Prof Ana") : DadosImpressoes.Professor(606061, "I6-Prof Rui") : DadosImpressoes.Professor(606062, "I6-Prof Eva")
        ' Teacher 606061's assignment on Biologia is inactive, and teacher 606062 teaches Canto.
        DadosImpressoes.ProfessorTurno(606060, 606060, 606060) : DadosImpressoes.ProfessorTurno(606061, 606061, 606060) : DadosImpressoes.ProfessorTurno(606062, 606061, 606061, False) : DadosImpressoes.ProfessorTurno(606063, 606062, 606062)
        Database.Exec("INSERT INTO M_EquipaPedagogicaActas (PK_EquipaPedagogicaActas, FK_Turma, Acta) VALUES (606060, 606060, 'I6-Texto da acta')")
        DadosImpressoes.Novo("M_EquipaPedagogicaActasOrdemTrabalhos (PK_EquipaPedagogicaActasOrdemTrabalhos, FK_EquipaPedagogicaActas, OrdemTrabalhos)", 606060, "I6-Ponto 1")
        DadosImpressoes.Novo("M_EquipaPedagogicaActasOrdemTrabalhos (PK_EquipaPedagogicaActasOrdemTrabalhos, FK_EquipaPedagogicaActas, OrdemTrabalhos)", 606060, "I6-Ponto 2")
        ' The other attendees are inserted Z first, and the minutes below expect them sorted by
        ' subject name.
        DadosImpressoes.Novo("M_EquipaPedagogicaActasOutrosElementos (PK_EquipaPedagogicaActasOutrosElementos, FK_EquipaPedagogicaActas, Disciplina, Professor)", 606060, "Z-Psicologia", "I6-Dra Sofia")
        DadosImpressoes.Novo("M_EquipaPedagogicaActasOutrosElementos (PK_EquipaPedagogicaActasOutrosElementos, FK_EquipaPedagogicaActas, Disciplina, Professor)", 606060, "A-Apoio", "I6-Dr Paulo")
    End Sub

    Private Shared Function Linhas(t As DataTable, ParamArray colunas() As String) As String()
        ' The row's listed columns are joined by '|' through CStr, so every named column must
        ' exist in the table.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", colunas.Select(Function(c) CStr(r(c))))).ToArray()
    End Function

    ''' <summary>J76: the minutes of a class's pedagogical team: the agenda, and the attendees with the minutes' text.</summary>
    <Fact>
    Public Sub J76_ActaDaEquipaPedagogica()
        Actas()

        ' With the first flag True, the agenda is printed instead of the attendees.
        Dim pontos = imp.ImprimirActas(606060, 606060, True, True, True)
        ' NumeroPonto is expected empty for each agenda item.
        Assert.Equal({"|I6-Ponto 1", "|I6-Ponto 2"}, Linhas(pontos, "NumeroPonto", "DescricaoPonto"))

        Dim presentes = imp.ImprimirActas(606060, 606060, False, True, True)
        ' Canto, the subject without hours, and the inactive teacher are absent. Teacher 606060
        ' appears once per subject taught.
        Assert.Equal({"I6-Artes|I6-Prof Ana", "I6-Biologia|I6-Prof Ana", "A-Apoio|I6-Dr Paulo", "Z-Psicologia|I6-Dra Sofia"}, Linhas(presentes, "Disciplina", "Docente"))
        ' Every attendee row repeats the minutes' text.
        Assert.All(presentes.Rows.Cast(Of DataRow), Sub(r) Assert.Equal("I6-Texto da acta", r("AssuntosDeliberacoes")))
    End Sub

    ''' <summary>Course minutes without class teachers: the teachers of every class of the course that year, each named once.</summary>
    <Fact>
    Public Sub ActaDeCursoListaProfessoresDoCursoUmaVez()
        Actas()
        ' A second class of the same year and course, whose Artes shift is taught by teacher
        ' 606062.
        DadosImpressoes.Turma(606061, 2604, "I6-K") : DadosImpressoes.Oferta(606063, 606061, 606060) : DadosImpressoes.ProfessorTurno(606064, 606063, 606062)
        ' Rui's first row (I6-J's Biologia) is inactive; his active row in I6-K's Biologia still lists him.
        DadosImpressoes.Oferta(606064, 606061, 606061, 60, 3) : DadosImpressoes.ProfessorTurno(606065, 606064, 606061)
        ' The course minutes are keyed by course id 606060.
        Database.Exec("INSERT INTO M_ActasDireccaoCurso (PK_ActaDireccaoCurso, FK_Curso, Acta) VALUES (606060, 606060, 'I6-Acta do curso')")
        DadosImpressoes.Novo("M_ActasDireccaoCursoOrdemTrabalhos (PK_ActaDireccaoCursoOrdemTrabalhos, FK_ActaDireccaoCurso, OrdemTrabalhos)", 606060, "I6-Ponto C")

        ' With all flags False, the minutes are the course's, listing the teachers of every class
        ' of the course that year.
        Dim presentes = imp.ImprimirActas(606060, 606060, False, False, False)

        ' Canto's teacher is still absent. Teacher 606062 appears only through the other class's
        ' Artes, and each teacher-subject pair appears once.
        Assert.Equal({"I6-Artes|I6-Prof Ana|I6-Acta do curso", "I6-Artes|I6-Prof Eva|I6-Acta do curso", "I6-Biologia|I6-Prof Rui|I6-Acta do curso"}, Linhas(presentes, "Disciplina", "Docente", "AssuntosDeliberacoes").OrderBy(Function(x) x).ToArray())
        ' Class 0 with the agenda flag gives the course's agenda.
        Assert.Equal({"|I6-Ponto C"}, Linhas(imp.ImprimirActas(606060, 0, True, False, False), "NumeroPonto", "DescricaoPonto"))
    End Sub

    ''' <summary>J77: the terms of a qualification in the course's curricular order, one row per module, a term number per subject.</summary>
    <Fact>
    Public Sub J77_TermosDoAlunoPorOrdemCurricular()
        DadosImpressoes.Aluno(606070, "I6-Diana Reis", 67070)
        DadosImpressoes.Curso(606070, True)
        DadosImpressoes.Disciplina(606070, "I6-Filosofia") : DadosImpressoes.Disciplina(606071, "I6-Inglês T") : DadosImpressoes.Disciplina(606072, "I6-Fora")
        ' Inglês T (group 21) has order 1 and Filosofia order 2. Fora has no matrix row in the
        ' course and is expected missing.
        DadosImpressoes.Matriz(606070, 606070, 606070, 0, 2) : DadosImpressoes.Matriz(606071, 606070, 606071, 21, 1)
        DadosImpressoes.Habilitacao(606070, 606070, 606070)
        ' Final grades are 15, 0 and 12. A 0 prints as "--".
        DadosImpressoes.HabDisciplina(606070, 606070, 606070, 0, 15) : DadosImpressoes.HabDisciplina(606071, 606070, 606071, 21, 0) : DadosImpressoes.HabDisciplina(606072, 606070, 606072, 0, 12)
        DadosImpressoes.HabModulo(606070, 1, 14, #1/10/2604#) : DadosImpressoes.HabModulo(606070, 2, 16, #3/15/2604#) : DadosImpressoes.HabModulo(606071, 1, 0, #2/1/2604#) : DadosImpressoes.HabModulo(606072, 1, 12, #2/2/2604#)

        Dim termos = imp.GeraTermosAluno(606070, 606070, False)

        Dim cols = {"NomeAluno", "NumProcesso", "Disciplina", "DesignacaoModulo", "Classificacao", "ClassificacaoFinal", "Data", "NumTermo", "NumModulos"}
        ' Group 21 adds "(Geral 10/11)" to the name. Grade 0 prints as "--". NumTermo counts
        ' subjects in curricular order, and NumModulos gives each subject's module count.
        Assert.Equal({"I6-Diana Reis|67070|I6-Inglês T (Geral 10/11)|Módulo 1|--|--|01/02/2604|1|1",
                      "I6-Diana Reis|67070|I6-Filosofia|Módulo 1|14|15|10/01/2604|2|2",
                      "I6-Diana Reis|67070|I6-Filosofia|Módulo 2|16|15|15/03/2604|2|2"}, Linhas(termos, cols))
        ' With True, each grade gets " (Equi.)" appended, dashes included.
        Assert.Equal({"-- (Equi.)", "14 (Equi.)", "16 (Equi.)"}, Linhas(imp.GeraTermosAluno(606070, 606070, True), "Classificacao"))
    End Sub

    ''' <summary>J78: the students admitted to the oral exam with their class and situation, and the subjects of an enrolment.</summary>
    <Fact>
    Public Sub J78_Mapa34AdmitidosOralEMapa008()
        ' The two classes have school years 15 and 30. In Mapa008 only Economia's class carries a
        ' year label.
        DadosImpressoes.Turma(606080, 2605, "I6-E1", fkAno:=15) : DadosImpressoes.Turma(606081, 2605, "I6-E2", fkAno:=30)
        DadosImpressoes.Disciplina(606080, "I6-Economia") : DadosImpressoes.Disciplina(606081, "I6-Direito") : DadosImpressoes.Disciplina(606082, "I6-Gestão")
        ' Economia is in group 24, the same group as exam 606080.
        DadosImpressoes.Matriz(606080, 0, 606080, 24) : DadosImpressoes.Matriz(606081, 0, 606081) : DadosImpressoes.Matriz(606082, 0, 606082)
        DadosImpressoes.Oferta(606080, 606080, 606080) : DadosImpressoes.Oferta(606081, 606081, 606081) : DadosImpressoes.Oferta(606082, 606080, 606082)
        Database.Exec("INSERT INTO D_SituacaoMatricula (PK_SituacaoMatricula, Descricao) VALUES (606080, 'I6-Em curso')")
        DadosImpressoes.Aluno(606080, "I6-Hugo Matos", 68080) : DadosImpressoes.Aluno(606081, "I6-Inês Nunes", 68081) : DadosImpressoes.Aluno(606082, "I6-João Pires", 68082)
        DadosImpressoes.Matricula(606080, 606080, 1) : DadosImpressoes.Linha(606080, 606080, 606080, 606080)
        ' Enrolment 606081 belongs to student 606082, with lines in situations 6, 7 and 1. Student
        ' 606081 has no enrolment.
        DadosImpressoes.Matricula(606081, 606082, 2) : DadosImpressoes.Linha(606081, 606081, 606080, 6) : DadosImpressoes.Linha(606082, 606081, 606081, 7) : DadosImpressoes.Linha(606083, 606081, 606082, 1)
        Dim exame = "INSERT INTO M_ExameRecuperacao (PK_ExameRecuperacao, FK_EpocaRecuperacao, FK_Disciplina, IDsModulos, FK_GrupoOpcaoDisciplinar, SujeitoExameOral, SalaExOral) VALUES (@p0, 606080, 606080, '1,2', @p1, 1, @p2)"
        ' Exam 606080 is in group 24 with room S1. Exam 606081 is in group 0.
        Database.Exec(exame, 606080, 24, "I6-S1") : Database.Exec(exame, 606081, 0, "I6-S0")
        Dim inscricao = "M_InscricaoExame (PK_InscricaoExame, FK_ExameRecuperacao, FK_Aluno, AdmitidoExameOral)"
        DadosImpressoes.Novo(inscricao, 606080, 606080, 1) : DadosImpressoes.Novo(inscricao, 606080, 606081, 1) : DadosImpressoes.Novo(inscricao, 606080, 606082, 0)
        ' Student 606080 is signed up twice for the same exam, and 606082 is admitted only to the
        ' other exam.
        DadosImpressoes.Novo(inscricao, 606080, 606080, 1) : DadosImpressoes.Novo(inscricao, 606081, 606082, 1)

        Dim mapa34 = imp.ImprimirMapa34(606080, "I6-Economia (Esp. 10/11)", "1,2", "", 2605, 1)

        ' The duplicate sign-up gives one row. Without an enrolment, class and situation show
        ' "--##--", and the student not admitted is left out.
        Assert.Equal({"68080|I6-Hugo Matos|I6-E1##I6-Em curso|I6-S1", "68081|I6-Inês Nunes|--##--|I6-S1"}, Linhas(mapa34, "Numero", "Nome", "Turma", "Sala"))
        ' Only the subject label differs from the call above, and it gives no rows.
        Assert.Equal(0, imp.ImprimirMapa34(606080, "I6-Economia (Esp. 12)", "1,2", "", 2605, 1).Rows.Count)
        Dim mapa008 = imp.ImprimirMapa008(606081)
        ' The Gestão line, in situation 1, is expected missing. Economia carries a year label
        ' before its class, and Direito does not.
        Assert.Equal({"I6-Direito|I6-E2", "I6-Economia|11º I6-E1"}, Linhas(mapa008, "Disciplinas", "Turma").OrderBy(Function(x) x).ToArray())
    End Sub
End Class
