' Orders DTOListaAlunosDirectorTurma items by NumOrdem in ascending order, with zero placed ahead
' of every other value.
Imports RecorrenteService.DALDTOs
Public Class ComparadorDTOAlunosTurmaOrdem

    Implements IComparer(Of DTOListaAlunosDirectorTurma)

    Public Function Compare(ByVal x As DTOListaAlunosDirectorTurma, ByVal y As DTOListaAlunosDirectorTurma) As Integer Implements System.Collections.Generic.IComparer(Of DTOListaAlunosDirectorTurma).Compare

        If x.NumOrdem = y.NumOrdem Then
            Return 0
        ElseIf x.NumOrdem = 0 Then
            Return -1
        ElseIf y.NumOrdem = 0 Then
            Return 1
        ElseIf x.NumOrdem > y.NumOrdem Then
            Return 1
        ElseIf x.NumOrdem < y.NumOrdem Then
            Return -1
        Else
            Return 0
        End If

    End Function
End Class
