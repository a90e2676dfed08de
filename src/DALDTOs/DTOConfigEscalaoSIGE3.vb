Namespace DALDTOs
    ''' <summary>
    ''' The SIGE3 grant-tier set-up of a school and year: the tier used for students with no grant
    ''' and the list of tier equivalences.
    ''' </summary>
    Public Class DTOConfigEscalaoSIGE3

        Public Property PK_ConfigSige As Integer
        Public Property PK_EscalaoSIGENormal As Integer
        Public Property Nome_EscalaoSIGENormal As String
        Public Property Lista_Escaloes As List(Of DTOEquivaEscalaoSIGE3)

        ''' <summary>
        ''' The list reference is kept, so later changes to the caller's list show up here.
        ''' </summary>
        Public Sub New(ByVal idConfig As Integer, ByVal idEscalaoNormal As Integer, ByVal nomeEscalaoNormal As String, ByVal listaEscaloes As List(Of DTOEquivaEscalaoSIGE3))
            Me.PK_ConfigSige = idConfig
            Me.PK_EscalaoSIGENormal = idEscalaoNormal
            Me.Nome_EscalaoSIGENormal = nomeEscalaoNormal
            Me.Lista_Escaloes = listaEscaloes
        End Sub

    End Class
End Namespace
