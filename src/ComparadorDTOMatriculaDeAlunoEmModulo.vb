' Orders DTOMatriculaDeAlunoEmModulo items by Ordem in ascending order, with zero ahead of every
' non-zero value.
Imports RecorrenteService.DALDTOs

Public Class ComparadorDTOMatriculaDeAlunoEmModulo

    Implements IComparer(Of DTOMatriculaDeAlunoEmModulo)

    Public Function Compare(ByVal x As DTOMatriculaDeAlunoEmModulo, ByVal y As DTOMatriculaDeAlunoEmModulo) As Integer Implements System.Collections.Generic.IComparer(Of DTOMatriculaDeAlunoEmModulo).Compare

        If x.Ordem = y.Ordem Then
            Return 0
        ElseIf x.Ordem = 0 Then
            Return -1
        ElseIf y.Ordem = 0 Then
            Return 1
        ElseIf x.Ordem > y.Ordem Then
            Return 1
        ElseIf x.Ordem < y.Ordem Then
            Return -1
        Else
            Return 0
        End If

    End Function

End Class
