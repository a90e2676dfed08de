Namespace DALDTOs
    ''' <summary>
    ''' An e-mail sent from the application, with the program it was sent from, the class and
    ''' teacher, the addresses, the text, whether it was delivered and its attachments. DataEnvio is
    ''' the send date as text.
    ''' </summary>
    Public Class DTOEmailEnviado

        Public Property PK_EmailEnviado As Integer
        Public Property Tipo_Programa As String
        Public Property FK_Turma As Integer
        Public Property FK_Professor As Integer
        Public Property NIF_Professor As String
        Public Property Data_Envio As String
        Public Property Email_De As String
        Public Property Email_Para As String
        Public Property Assunto_Email As String
        Public Property Texto_Email As String
        Public Property Nome_Destinatario As String
        Public Property Envio_Sucesso As Boolean
        Public Property Anexos_Email As List(Of DTOAnexoEmail)

        Public Sub New(ByVal idEmailEnviado As Integer, ByVal tipoPrograma As String, ByVal idTurma As Integer, ByVal idProfessor As Integer, ByVal nifProfessor As String, ByVal dataEnvio As String, ByVal emailDe As String, ByVal emailPara As String, ByVal assunto As String, ByVal textoEmail As String, ByVal nomeDestinatario As String, ByVal envioComSucesso As Boolean, ByVal anexos As List(Of DTOAnexoEmail))
            Me.PK_EmailEnviado = idEmailEnviado
            Me.Tipo_Programa = tipoPrograma
            Me.FK_Turma = idTurma
            Me.FK_Professor = idProfessor
            Me.NIF_Professor = nifProfessor
            Me.Data_Envio = dataEnvio
            Me.Email_De = emailDe
            Me.Email_Para = emailPara
            Me.Assunto_Email = assunto
            Me.Texto_Email = textoEmail
            Me.Nome_Destinatario = nomeDestinatario
            Me.Envio_Sucesso = envioComSucesso
            Me.Anexos_Email = anexos
        End Sub

    End Class
End Namespace
