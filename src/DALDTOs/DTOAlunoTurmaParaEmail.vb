Namespace DALDTOs
    ''' <summary>
    ''' A student of a class with the e-mail addresses used to write to the student and to the
    ''' guardian.
    ''' </summary>
    Public Class DTOAlunoTurmaParaEmail

        Public Property NumOrdem As Integer
        Public Property FK_Aluno As Integer
        Public Property NomeAluno As String
        Public Property Processo As Integer
        Public Property Idade As Integer
        Public Property IDMatricula As Integer
        ''' <summary>
        ''' Stored as given; no address format is checked here, and Nothing stays Nothing.
        ''' </summary>
        Public Property EmailAluno As String
        Public Property NomeEE As String
        Public Property EmailEE As String

        ''' <summary>
        ''' The parameters processo, idade, idMatricula, emailAluno, nomeEE and emailEE differ from
        ''' their properties only by case, so Me. is needed there. The parameters numeroOrdem,
        ''' idAluno and nome map to NumOrdem, FK_Aluno and NomeAluno instead.
        ''' </summary>
        Public Sub New(ByVal numeroOrdem As Integer, ByVal idAluno As Integer, ByVal nome As String, ByVal processo As Integer, ByVal idade As Integer, ByVal idMatricula As Integer, ByVal emailAluno As String, ByVal nomeEE As String, ByVal emailEE As String)
            Me.NumOrdem = numeroOrdem
            Me.FK_Aluno = idAluno
            Me.NomeAluno = nome
            Me.Processo = processo
            Me.Idade = idade
            Me.IDMatricula = idMatricula
            Me.EmailAluno = emailAluno
            Me.NomeEE = nomeEE
            Me.EmailEE = emailEE
        End Sub

    End Class
End Namespace
