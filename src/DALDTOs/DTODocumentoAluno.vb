Namespace DALDTOs
    ''' <summary>
    ''' A document kept in a student's file. Data is the document date as text; Imagem is Nothing
    ''' when no file is stored.
    ''' </summary>
    Public Class DTODocumentoAluno

        Public Property PK_DocumentoAluno As Integer
        Public Property FK_Aluno As Integer
        Public Property Data As String
        Public Property Entidade As String
        Public Property Assunto As String
        Public Property NomeFicheiro As String
        Public Property Imagem As Byte()

        Public Sub New(ByVal idDocumento As Integer, ByVal idAluno As Integer, ByVal data As String, ByVal entidade As String, ByVal assunto As String, ByVal nomeFicheiro As String, ByVal imagem As Byte())
            Me.PK_DocumentoAluno = idDocumento
            Me.FK_Aluno = idAluno
            Me.Data = data
            Me.Entidade = entidade
            Me.Assunto = assunto
            Me.NomeFicheiro = nomeFicheiro
            Me.Imagem = imagem
        End Sub

    End Class
End Namespace
