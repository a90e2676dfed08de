Namespace DALDTOs
    ''' <summary>
    ''' One attachment of a sent e-mail: its key, the e-mail it belongs to, its file name and its
    ''' bytes.
    ''' </summary>
    Public Class DTOAnexoEmail

        Public Property PK_EmailEnviadoAnexo As Integer
        Public Property FK_EmailEnviado As Integer
        Public Property Nome_Anexo As String
        Public Property Ficheiro_Anexo As Byte()

        ''' <summary>
        ''' The byte array is kept as passed, so Nothing stays Nothing.
        ''' </summary>
        Public Sub New(ByVal idAnexo As Integer, ByVal idEmailEnviado As Integer, ByVal nomeAnexo As String, ByVal ficheiro As Byte())
            Me.PK_EmailEnviadoAnexo = idAnexo
            Me.FK_EmailEnviado = idEmailEnviado
            Me.Nome_Anexo = nomeAnexo
            Me.Ficheiro_Anexo = ficheiro
        End Sub

    End Class
End Namespace
