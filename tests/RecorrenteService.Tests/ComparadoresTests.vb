Imports RecorrenteService.DALDTOs

''' <summary>J93: the sort comparers, each through List.Sort on DTOs built as the services build them.</summary>
Public Class ComparadoresTests
    ''' <summary>
    ''' NumOrdem and Processo come straight from the arguments. The two other ids are derived as
    ''' 707000 + ordem and 707100 + ordem, so each DTO stays distinct.
    ''' </summary>
    Private Shared Function Aluno(ordem As Integer, nome As String, processo As Integer) As DTOListaAlunosDirectorTurma
        Return New DTOListaAlunosDirectorTurma(ordem, 707000 + ordem, nome, 30, processo, 707100 + ordem, True)
    End Function

    <Fact>
    Public Sub AlunosTurmaSortByNameIgnoringCaseWithEmptyFirst()
        ' Accented letters sort as their plain letters.
        Dim l As New List(Of DTOListaAlunosDirectorTurma) From {Aluno(1, "E7-Óscar", 3), Aluno(2, "e7-ana", 9), Aluno(3, "", 5), Aluno(4, "E7-Élia", 1), Aluno(5, "E7-bruno", 2), Aluno(6, "E7-Álvaro", 4)}
        ' The comparer ignores case and accents and puts the empty name first, so "Álvaro" comes
        ' before "ana".
        l.Sort(New ComparadorDTOAlunosTurma)
        Assert.Equal({"", "E7-Álvaro", "e7-ana", "E7-bruno", "E7-Élia", "E7-Óscar"}, l.Select(Function(a) a.NomeAluno).ToArray())
        ' "José" and "JOSE" compare as equal, because both the accent and the case are ignored.
        Assert.Equal(0, New ComparadorDTOAlunosTurma().Compare(Aluno(1, "E7-José", 1), Aluno(2, "E7-JOSE", 2)))
        ' StripAccents also folds the ordinal marks ª and º into plain a and o.
        Assert.Equal("2a Fase, no 3", New Services.UtilService().StripAccents("2ª Fase, nº 3"))

        Dim e As New List(Of DTOAlunoTurmaParaEmail)
        For Each n In {"E7-Ze", "", "e7-alvaro", "E7-Beatriz"}
            e.Add(New DTOAlunoTurmaParaEmail(e.Count + 1, 707000 + e.Count, n, 1, 20, 0, "a@e7.pt", "EE", "ee@e7.pt"))
        Next
        ' The e-mail DTO comparer gives the same order: empty name first, then case-insensitive by
        ' name.
        e.Sort(New ComparadorDTOAlunosTurmaEmail)
        Assert.Equal({"", "e7-alvaro", "E7-Beatriz", "E7-Ze"}, e.Select(Function(a) a.NomeAluno).ToArray())
    End Sub

    <Fact>
    Public Sub OrdemAndProcessoAscendingWithZeroBeforeNegatives()
        ' NumOrdem values are 12, 0, 3, -1, 5, and Processo values are 7, -3, 0, 40, 2.
        Dim l As New List(Of DTOListaAlunosDirectorTurma) From {Aluno(12, "A", 7), Aluno(0, "B", -3), Aluno(3, "C", 0), Aluno(-1, "D", 40), Aluno(5, "E", 2)}
        l.Sort(New ComparadorDTOAlunosTurmaOrdem)
        ' Zero sorts first, then the negative value, then the positives ascending. This is not
        ' plain numeric order.
        Assert.Equal({0, -1, 3, 5, 12}, l.Select(Function(a) a.NumOrdem).ToArray())
        l.Sort(New ComparadorDTOAlunosTurmaProcesso)
        ' Sorting by Processo follows the same rule: 0, then -3, then 2, 7, 40.
        Assert.Equal({0, -3, 2, 7, 40}, l.Select(Function(a) a.Processo).ToArray())
    End Sub

    <Fact>
    Public Sub DisciplinasMenuSumarioPutTheAllShiftsEntryAfterItsShifts()
        ' As ProfessorService builds them: shifts of B at 3 and 5, the union row "B#0" at 3 + 2 = 5 with shift 0.
        Dim l As New List(Of DTODisciplinasProfessorMenuSumariosWeb) From {
            New DTODisciplinasProfessorMenuSumariosWeb(707002, "<Todos os Turnos (B)>", 0, "707002#0", 707500, 5),
            New DTODisciplinasProfessorMenuSumariosWeb(707002, "B T2", 707012, "707002#707012", 707500, 5),
            New DTODisciplinasProfessorMenuSumariosWeb(707003, "C", 707013, "707003#707013", 707500, 7),
            New DTODisciplinasProfessorMenuSumariosWeb(707002, "B T1", 707011, "707002#707011", 707500, 3),
            New DTODisciplinasProfessorMenuSumariosWeb(707001, "A", 707010, "707001#707010", 707500, 1)}
        ' Rows sort by their last argument, the position. Of the two rows at position 5, the
        ' shift-0 union row goes after "B T2".
        l.Sort(New ComparadorDTODisciplinasTurmaMenuSumario())
        Assert.Equal({"A", "B T1", "B T2", "<Todos os Turnos (B)>", "C"}, l.Select(Function(d) d.Disciplina).ToArray())
    End Sub

    <Fact>
    Public Sub EventosNewestFirstThenHigherTempo()
        Dim l As New List(Of DTOEvento) From {
            New DTOEvento(#2/3/2710#, 2, "E7-a", Services.UtilService.ClassesEventos.Falta, ""),
            New DTOEvento(#2/5/2710#, 1, "E7-b", Services.UtilService.ClassesEventos.Agenda, ""),
            New DTOEvento(#2/3/2710#, 4, "E7-c", Services.UtilService.ClassesEventos.Comportamento, ""),
            New DTOEvento(#1/30/2710#, 9, "E7-d", Services.UtilService.ClassesEventos.Falta, "")}
        ' The newest date comes first. On 3 February, Tempo 4 ("E7-c") goes before Tempo 2
        ' ("E7-a").
        l.Sort(New ComparadorDTOEventoDecrescenteDataTempo)
        Assert.Equal({"E7-b", "E7-c", "E7-a", "E7-d"}, l.Select(Function(e) e.Titulo).ToArray())
    End Sub

    <Fact>
    Public Sub PercursoModuloAndProfessoresOrders()
        Dim p As New List(Of DTOPercursoEscolarAluno)
        For Each ano In {2712, 0, 2705, 2709}
            p.Add(New DTOPercursoEscolarAluno(p.Count, 707001, 3, "Sec", 14, "10", ano, ano & "/" & ano + 1, "E7-Escola", True, 0, 0, True))
        Next
        ' School years sort ascending, with year 0 first.
        p.Sort(New ComparadorDTOPercursoEscolarAluno)
        Assert.Equal({0, 2705, 2709, 2712}, p.Select(Function(x) x.AnoLectivo_Inteiro).ToArray())

        Dim m As New List(Of DTOMatriculaDeAlunoEmModulo)
        For Each o In {4, -2, 0, 1}
            m.Add(New DTOMatriculaDeAlunoEmModulo With {.Ordem = o})
        Next
        ' Ordem follows the zero-first rule: 0, -2, 1, 4.
        m.Sort(New ComparadorDTOMatriculaDeAlunoEmModulo)
        Assert.Equal({0, -2, 1, 4}, m.Select(Function(x) x.Ordem).ToArray())

        Dim pr As New List(Of DTOProfessoresNotificacoes) From {
            New DTOProfessoresNotificacoes(1, 11, "E7-Ursula", "1"), New DTOProfessoresNotificacoes(2, 12, "", "2"),
            New DTOProfessoresNotificacoes(3, 13, "e7-carla", "3"), New DTOProfessoresNotificacoes(4, 14, "E7-Alvaro", "4")}
        ' Teachers sort by name, case-insensitive, empty first: "" (2), "E7-Alvaro" (4),
        ' "e7-carla" (3), "E7-Ursula" (1).
        pr.Sort(New ComparadorDTOProfessores)
        Assert.Equal({2, 4, 3, 1}, pr.Select(Function(x) x.IDProfessor).ToArray())
    End Sub
End Class
