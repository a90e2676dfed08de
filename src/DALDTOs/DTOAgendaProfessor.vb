' Carries one DTOAgendaProfessor entry filled by a ten-argument constructor. Dia and CreatedOn are
' Date values, while HoraInicio and HoraTermo stay strings.
Namespace DALDTOs

Public Class DTOAgendaProfessor

    'Propriedades
    Public Property Disciplina As String
    Public Property IDDisciplina As Integer

    Public Property IDProfessor As Integer

    Public Property Pk_ProfessorAgenda As Integer
    Public Property Descricao As String

    Public Property IDTurma As Integer

    Public Property Dia As Date

    Public Property HoraInicio As String

    Public Property HoraTermo As String

    Public Property CreatedOn As Date

    'Constructor
    Public Sub New(ByVal PkProfessorAgenda As Integer, ByVal NomeDisciplina As String, PKDisciplina As Integer, PKProfessor As Integer, ByVal descricao As String, idTurma As Integer, dia As Date, horaInicio As String, horaTermo As String, createdOn As Date)

        ' Me. is needed because several parameters differ from their properties only by letter
        ' case, which VB ignores; without it, a line such as Dia = dia would assign the parameter
        ' to itself.
        Me.Pk_ProfessorAgenda = PkProfessorAgenda
        Me.Disciplina = NomeDisciplina
        Me.IDDisciplina = PKDisciplina
        Me.IDProfessor = PKProfessor
        Me.IDTurma = idTurma
        Me.Dia = dia
        Me.HoraInicio = horaInicio
        Me.HoraTermo = horaTermo
        Me.CreatedOn = createdOn
        Me.Descricao = descricao


    End Sub


End Class
End Namespace
