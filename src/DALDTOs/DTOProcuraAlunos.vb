Namespace DALDTOs
    ''' <summary>
    ''' A student found by a search: key, process number, the text that matched, name, classes and
    ''' years, and the class used to open the student.
    ''' </summary>
    Public Class DTOProcuraAlunos

        Public Property PK_Aluno As Integer
        Public Property Processo As Integer
        Public Property Texto As String
        Public Property Nome As String
        Public Property Turmas As String
        Public Property Anos As String
        Public Property FK_Turma As Integer

        Public Sub New(ByVal idAluno As Integer, ByVal processo As Integer, ByVal texto As String, ByVal nome As String, ByVal turmas As String, ByVal anos As String, ByVal idTurma As Integer)
            Me.PK_Aluno = idAluno
            Me.Processo = processo
            Me.Texto = texto
            Me.Nome = nome
            Me.Turmas = turmas
            Me.Anos = anos
            Me.FK_Turma = idTurma
        End Sub

    End Class
End Namespace
