Namespace DALDTOs
    ''' <summary>
    ''' A student with his photo. PK_Imagem is 0 and Foto Nothing when no photo is stored.
    ''' </summary>
    Public Class DTOFotosAlunos

        Public Property PK_Aluno As Integer
        Public Property Processo As Integer
        Public Property Nome As String
        Public Property NomeAluno As String
        Public Property Foto As System.Drawing.Image
        Public Property PK_Imagem As Integer

        Public Sub New(ByVal idAluno As Integer, ByVal processo As Integer, ByVal nome As String, ByVal nomeAluno As String, ByVal foto As System.Drawing.Image, ByVal idImagem As Integer)
            Me.PK_Aluno = idAluno
            Me.Processo = processo
            Me.Nome = nome
            Me.NomeAluno = nomeAluno
            Me.Foto = foto
            Me.PK_Imagem = idImagem
        End Sub

    End Class
End Namespace
