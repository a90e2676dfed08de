' Orders DTOListaAlunosDirectorTurma items by Processo in ascending order, the same scheme
' ComparadorDTOAlunosTurmaOrdem uses for NumOrdem.
Imports RecorrenteService.DALDTOs

Public Class ComparadorDTOAlunosTurmaProcesso

    Implements IComparer(Of DTOListaAlunosDirectorTurma)

    Public Function Compare(ByVal x As DTOListaAlunosDirectorTurma, ByVal y As DTOListaAlunosDirectorTurma) As Integer Implements System.Collections.Generic.IComparer(Of DTOListaAlunosDirectorTurma).Compare

        If x.Processo = y.Processo Then
            Return 0
        ElseIf x.Processo = 0 Then
            Return -1
        ElseIf y.Processo = 0 Then
            Return 1
        ElseIf x.Processo > y.Processo Then
            Return 1
        ElseIf x.Processo < y.Processo Then
            Return -1
        Else
            Return 0
        End If

    End Function
End Class
