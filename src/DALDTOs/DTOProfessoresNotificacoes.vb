Namespace DALDTOs
    ''' <summary>
    ''' A teacher who can receive notifications, ordered by NomeProfessor.
    ''' </summary>
    Public Class DTOProfessoresNotificacoes

        ''' <summary>
        ''' IDProfessor and IDProfAlunos are separate keys, filled in that order by the first two
        ''' constructor arguments, which are both Integers, so a swap is not caught.
        ''' </summary>
        Public Property IDProfessor As Integer
        Public Property IDProfAlunos As Integer
        Public Property NomeProfessor As String
        ''' <summary>
        ''' NIFProfessor is text and is kept as given.
        ''' </summary>
        Public Property NIFProfessor As String

        Public Sub New(ByVal idProfessor As Integer, ByVal idProfAlunos As Integer, ByVal nomeProfessor As String, ByVal nifProfessor As String)
            Me.IDProfessor = idProfessor
            Me.IDProfAlunos = idProfAlunos
            Me.NomeProfessor = nomeProfessor
            Me.NIFProfessor = nifProfessor
        End Sub

    End Class
End Namespace
