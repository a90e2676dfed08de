' Carries a recovery period's name with its active and blocked flags, set once by the constructor
' and exchanged with EpocasRecuperacaoService.
Namespace DALDTOs
Public Class DTOEpocaRecuperacao

    Property NomeEpoca As String
    Property EpocaActiva As Boolean
    Property EpocaBloqueada As Boolean

    Public Sub New(ByVal designacaoEpoca As String, ByVal activa As Boolean, ByVal epocaBloq As Boolean)
        Me.NomeEpoca = designacaoEpoca
        Me.EpocaActiva = activa
        Me.EpocaBloqueada = epocaBloq
    End Sub

End Class
End Namespace
