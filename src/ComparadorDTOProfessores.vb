' Orders DTOProfessoresNotificacoes items by NomeProfessor, comparing the UCase of
' UtilService.StripAccents applied to each name. Equal results tie, an empty name sorts first and
' the rest follow VB string order.
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

Public Class ComparadorDTOProfessores

    Implements IComparer(Of DTOProfessoresNotificacoes)

    Public Function Compare(ByVal x As DTOProfessoresNotificacoes, ByVal y As DTOProfessoresNotificacoes) As Integer Implements System.Collections.Generic.IComparer(Of DTOProfessoresNotificacoes).Compare

        Dim myUtil As New UtilService
        ' Normalised equality is tested before the empty checks, so two empty names return 0
        ' rather than -1.
        If UCase(myUtil.StripAccents(x.NomeProfessor)) = UCase(myUtil.StripAccents(y.NomeProfessor)) Then
            Return 0
        ElseIf x.NomeProfessor = "" Then
            Return -1
        ElseIf y.NomeProfessor = "" Then
            Return 1
        ElseIf UCase(myUtil.StripAccents(x.NomeProfessor)) > UCase(myUtil.StripAccents(y.NomeProfessor)) Then
            Return 1
        ElseIf UCase(myUtil.StripAccents(x.NomeProfessor)) < UCase(myUtil.StripAccents(y.NomeProfessor)) Then
            Return -1
        Else
            Return 0
        End If

    End Function
End Class
