Imports RecorrenteService.DALDTOs

Public Class ComparadorDTODisciplinasTurmaMenuSumario

    Implements IComparer(Of DTODisciplinasProfessorMenuSumariosWeb)

    ''' <summary>
    ''' A negative result puts x before y and a positive one puts y before x. If either argument is
    ''' Nothing, reading its properties throws.
    ''' </summary>
    Public Function Compare(ByVal x As DTODisciplinasProfessorMenuSumariosWeb, ByVal y As DTODisciplinasProfessorMenuSumariosWeb) As Integer Implements System.Collections.Generic.IComparer(Of DTODisciplinasProfessorMenuSumariosWeb).Compare

        ' On equal Ordem_Disciplina, an entry with FK_OfertaTurno 0 goes after the other one.
        If x.Ordem_Disciplina = y.Ordem_Disciplina Then
            ' Two entries that both have Ordem_Disciplina 0 also reach this tie-break, because the
            ' equality test runs before the zero checks. If both or neither FK_OfertaTurno is 0,
            ' the pair ties.
            If x.FK_OfertaTurno = 0 AndAlso y.FK_OfertaTurno <> 0 Then
                Return 1
            End If
            If y.FK_OfertaTurno = 0 AndAlso x.FK_OfertaTurno <> 0 Then
                Return -1
            End If
            Return 0
        End If

        ' Otherwise ascending by Ordem_Disciplina, with 0 placed before every other value.
        If x.Ordem_Disciplina = 0 Then
            ' For example, x with Ordem_Disciplina 0 and y with 5 gives -1, so x sorts first.
            Return -1
        ElseIf y.Ordem_Disciplina = 0 Then
            Return 1
        ElseIf x.Ordem_Disciplina > y.Ordem_Disciplina Then
            Return 1
        ElseIf x.Ordem_Disciplina < y.Ordem_Disciplina Then
            Return -1
        Else
            Return 0
        End If

    End Function
End Class
