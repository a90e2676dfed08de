Namespace DALDTOs
    ''' <summary>
    ''' A student's registration in a recovery exam with the marks and absence flags. The marks are
    ''' text: an empty text means no mark, and a comma is the decimal separator.
    ''' </summary>
    Public Class DTOAvaliacaoInscricoesERecuperacao

        Public Property Processo As Integer
        Public Property Nome As String
        Public Property DataAvaliacao As Date
        Public Property Faltou As Boolean
        Public Property Nota As String
        Public Property NotaEscrita As String
        Public Property NotaOral As String
        Public Property Admitido As Boolean
        Public Property SujeitoExameOral As Boolean
        Public Property FaltouOral As Boolean

        Public Sub New(ByVal processo As Integer, ByVal nome As String, ByVal dataAvaliacao As Date, ByVal faltou As Boolean, ByVal nota As String, ByVal notaEscrita As String, ByVal notaOral As String, ByVal admitidoExameOral As Boolean, ByVal sujeitoExameOral As Boolean, ByVal faltouOral As Boolean)
            Me.Processo = processo
            Me.Nome = nome
            Me.DataAvaliacao = dataAvaliacao
            Me.Faltou = faltou
            Me.Nota = nota
            Me.NotaEscrita = notaEscrita
            Me.NotaOral = notaOral
            Me.Admitido = admitidoExameOral
            Me.SujeitoExameOral = sujeitoExameOral
            Me.FaltouOral = faltouOral
        End Sub

    End Class
End Namespace
