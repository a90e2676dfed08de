' Orders DTOPercursoEscolarAluno items by AnoLectivo_Inteiro from the smallest value up, with zero
' placed ahead of everything else.
Imports RecorrenteService.DALDTOs

Public Class ComparadorDTOPercursoEscolarAluno

    Implements IComparer(Of DTOPercursoEscolarAluno)

    Public Function Compare(ByVal x As DTOPercursoEscolarAluno, ByVal y As DTOPercursoEscolarAluno) As Integer Implements System.Collections.Generic.IComparer(Of DTOPercursoEscolarAluno).Compare

        If x.AnoLectivo_Inteiro = y.AnoLectivo_Inteiro Then
            Return 0
        ElseIf x.AnoLectivo_Inteiro = 0 Then
            Return -1
        ElseIf y.AnoLectivo_Inteiro = 0 Then
            Return 1
        ElseIf x.AnoLectivo_Inteiro > y.AnoLectivo_Inteiro Then
            Return 1
        ElseIf x.AnoLectivo_Inteiro < y.AnoLectivo_Inteiro Then
            Return -1
        Else
            Return 0
        End If

    End Function
End Class
