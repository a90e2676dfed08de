Namespace DALDTOs
    ''' <summary>
    ''' The logos printed on a school's reports, as stored bytes (Nothing when none is stored), and
    ''' whether the school logo goes on the right.
    ''' </summary>
    Public Class DTOLogotiposRelatoriosByte

        Public Property Logotipo_Escola As Byte()
        Public Property Logotipo_ME As Byte()
        Public Property Logotipo_MT As Byte()
        Public Property Logotipo_FSE As Byte()
        Public Property LogotipoEscola_Direita As Boolean

        Public Sub New(ByVal logotipoEscola As Byte(), ByVal logotipoME As Byte(), ByVal logotipoMT As Byte(), ByVal logotipoFSE As Byte(), ByVal logotipoEscolaDireita As Boolean)
            Me.Logotipo_Escola = logotipoEscola
            Me.Logotipo_ME = logotipoME
            Me.Logotipo_MT = logotipoMT
            Me.Logotipo_FSE = logotipoFSE
            Me.LogotipoEscola_Direita = logotipoEscolaDireita
        End Sub

    End Class
End Namespace
