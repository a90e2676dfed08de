Namespace DALDTOs
    ''' <summary>
    ''' One grant-tier equivalence: a tier of the school (Nome_EscalaoGalmelio) and the SIGE3 tier
    ''' it maps to. PK_EquivEscaloes 0 with PK_EscalaoSIGE -1 marks a tier with no mapping saved
    ''' yet.
    ''' </summary>
    Public Class DTOEquivaEscalaoSIGE3

        Public Property PK_EquivEscaloes As Integer
        Public Property PK_EscalaoSIGE As Integer
        Public Property Nome_EscalaoSIGE As String
        Public Property Nome_EscalaoGalmelio As String

        Public Sub New(ByVal idEquivEscaloes As Integer, ByVal idEscalaoSIGE As Integer, ByVal nomeEscalaoSIGE As String, ByVal nomeEscalaoEscola As String)
            Me.PK_EquivEscaloes = idEquivEscaloes
            Me.PK_EscalaoSIGE = idEscalaoSIGE
            Me.Nome_EscalaoSIGE = nomeEscalaoSIGE
            Me.Nome_EscalaoGalmelio = nomeEscalaoEscola
        End Sub

    End Class
End Namespace
