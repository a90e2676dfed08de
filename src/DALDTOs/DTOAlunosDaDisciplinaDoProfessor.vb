Namespace DALDTOs
    ''' <summary>
    ''' A student of one of the teacher's subjects: class number, student key, name, age, situation
    ''' code, process number, enrolment, enrolment line and shift number.
    ''' </summary>
    Public Class DTOAlunosDaDisciplinaDoProfessor

        Public Property NumOrdem As Integer
        Public Property FK_Aluno As Integer
        Public Property NomeAluno As String
        Public Property Idade As Integer
        Public Property Situacao As String
        Public Property Processo As Integer
        Public Property IDMatricula As Integer
        Public Property IDLinhaMatricula As Integer
        Public Property NumeroTurno As Integer

        ''' <summary>
        ''' Values read from a DataRow are converted to Integer here, so a DBNull in any of them
        ''' throws.
        ''' </summary>
        Public Sub New(ByVal numeroOrdem As Integer, ByVal idAluno As Integer, ByVal nome As String, ByVal idade As Integer, ByVal situacaoAbreviatura As String, ByVal processo As Integer, ByVal idMatricula As Integer, ByVal idLinhaMatricula As Integer, ByVal numeroTurno As Integer)
            Me.NumOrdem = numeroOrdem
            Me.FK_Aluno = idAluno
            Me.NomeAluno = nome
            Me.Idade = idade
            Me.Situacao = situacaoAbreviatura
            Me.Processo = processo
            Me.IDMatricula = idMatricula
            Me.IDLinhaMatricula = idLinhaMatricula
            Me.NumeroTurno = numeroTurno
        End Sub

    End Class
End Namespace
