Namespace DALDTOs
    ''' <summary>
    ''' An allowed address range of a school: the first three parts of the address and the first and
    ''' last value of the fourth.
    ''' </summary>
    Public Class DTOGamaIP

        Public Property PK_GamaIP As Integer
        Public Property Endereco_ParteI_II_III As String
        Public Property Endereco_De As Integer
        Public Property Endereco_Ate As Integer
        Public Property IPFixo As Boolean

        Public Sub New(ByVal idGama As Integer, ByVal parteI_II_III As String, ByVal inicio As Integer, ByVal fim As Integer, ByVal ipFixo As Boolean)
            Me.PK_GamaIP = idGama
            Me.Endereco_ParteI_II_III = parteI_II_III
            Me.Endereco_De = inicio
            Me.Endereco_Ate = fim
            Me.IPFixo = ipFixo
        End Sub

    End Class
End Namespace
