Namespace DALDTOs
    ''' <summary>
    ''' A student of a class as listed for the class director: class number, student key, name, age,
    ''' process number, enrolment and whether the student attends in person.
    ''' </summary>
    Public Class DTOListaAlunosDirectorTurma

        Public Property NumOrdem As Integer
        Public Property FK_Aluno As Integer
        Public Property NomeAluno As String
        Public Property Idade As Integer
        Public Property Processo As Integer
        Public Property IDMatricula As Integer
        Public Property Presencial As Boolean

        ''' <summary>
        ''' Values read from a DataRow are converted here, so a DBNull in any of them throws.
        ''' </summary>
        Public Sub New(ByVal numeroOrdem As Integer, ByVal idAluno As Integer, ByVal nome As String, ByVal idade As Integer, ByVal processo As Integer, ByVal idMatricula As Integer, ByVal presencial As Boolean)
            Me.NumOrdem = numeroOrdem
            Me.FK_Aluno = idAluno
            Me.NomeAluno = nome
            Me.Idade = idade
            Me.Processo = processo
            Me.IDMatricula = idMatricula
            Me.Presencial = presencial
        End Sub

    End Class
End Namespace
