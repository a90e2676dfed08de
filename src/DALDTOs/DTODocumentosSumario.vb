Namespace DALDTOs
    ''' <summary>
    ''' A file attached to a lesson summary.
    ''' </summary>
    Public Class DTODocumentosSumario

        Public Property Pk_DocumentoSumarioProfissional As Integer
        Public Property FK_Sumario As Integer
        Public Property NomeFicheiro As String
        Public Property Descricao As String
        ''' <summary>
        ''' The array is stored by reference, so writing into the caller's array afterwards changes
        ''' this attachment's content as well.
        ''' </summary>
        Public Property Documento As Byte()

        ''' <summary>
        ''' Nothing is checked, so a Nothing file name, description or byte array is stored as
        ''' given.
        ''' </summary>
        Public Sub New(ByVal idDocumento As Integer, ByVal idSumario As Integer, ByVal nomeFicheiro As String, ByVal descricao As String, ByVal documento As Byte())
            Me.Pk_DocumentoSumarioProfissional = idDocumento
            Me.FK_Sumario = idSumario
            Me.NomeFicheiro = nomeFicheiro
            Me.Descricao = descricao
            Me.Documento = documento
        End Sub

    End Class
End Namespace
