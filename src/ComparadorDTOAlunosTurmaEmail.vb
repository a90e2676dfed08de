' Sorts DTOAlunoTurmaParaEmail items by NomeAluno with the same rules as ComparadorDTOAlunosTurma.
' Both names go through UtilService.StripAccents and UCase, equal results tie and an empty name
' comes first.
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

Public Class ComparadorDTOAlunosTurmaEmail

    Implements IComparer(Of DTOAlunoTurmaParaEmail)

    Public Function Compare(ByVal x As DTOAlunoTurmaParaEmail, ByVal y As DTOAlunoTurmaParaEmail) As Integer Implements System.Collections.Generic.IComparer(Of DTOAlunoTurmaParaEmail).Compare

        Dim myUtil As New UtilService

        If UCase(myUtil.StripAccents(x.NomeAluno)) = UCase(myUtil.StripAccents(y.NomeAluno)) Then
            Return 0
        ElseIf x.NomeAluno = "" Then
            Return -1
        ElseIf y.NomeAluno = "" Then
            Return 1
        ElseIf UCase(myUtil.StripAccents(x.NomeAluno)) > UCase(myUtil.StripAccents(y.NomeAluno)) Then
            Return 1
        ElseIf UCase(myUtil.StripAccents(x.NomeAluno)) < UCase(myUtil.StripAccents(y.NomeAluno)) Then
            Return -1
        Else
            Return 0
        End If

    End Function
End Class
