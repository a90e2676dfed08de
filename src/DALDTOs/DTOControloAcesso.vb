Namespace DALDTOs
    ''' <summary>
    ''' One access record of a user: who, from which address, and when the session started and ended
    ''' (as text).
    ''' </summary>
    Public Class DTOControloAcesso

        Public Property PK_ControloAcesso As Integer
        Public Property IDUtilizador As Integer
        Public Property TipoUtilizador As String
        Public Property NomeUtilizador As String
        Public Property EnderecoIP As String
        Public Property DataEntrada As String
        Public Property DataSaida As String

        Public Sub New(ByVal idControloAcesso As Integer, ByVal idUtilizador As Integer, ByVal tipoUtilizador As String, ByVal nomeUtilizador As String, ByVal enderecoIP As String, ByVal dataEntrada As String, ByVal dataSaida As String)
            Me.PK_ControloAcesso = idControloAcesso
            Me.IDUtilizador = idUtilizador
            Me.TipoUtilizador = tipoUtilizador
            Me.NomeUtilizador = nomeUtilizador
            Me.EnderecoIP = enderecoIP
            Me.DataEntrada = dataEntrada
            Me.DataSaida = dataSaida
        End Sub

    End Class
End Namespace
