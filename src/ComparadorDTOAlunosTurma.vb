' Orders DTOListaAlunosDirectorTurma items by NomeAluno for any sort that takes an IComparer. It
' compares the UCase of UtilService.StripAccents applied to each name, and it builds a new
' UtilService on every call.
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

Public Class ComparadorDTOAlunosTurma

    Implements IComparer(Of DTOListaAlunosDirectorTurma)

    Public Function Compare(ByVal x As DTOListaAlunosDirectorTurma, ByVal y As DTOListaAlunosDirectorTurma) As Integer Implements System.Collections.Generic.IComparer(Of DTOListaAlunosDirectorTurma).Compare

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
