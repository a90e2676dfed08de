Namespace DALDTOs
    ''' <summary>
    ''' The logos printed on a school's reports, as images (Nothing when none is stored), and
    ''' whether the school logo goes on the right.
    ''' </summary>
    Public Class DTOLogotiposRelatorios

        Public Property Logotipo_Escola As System.Drawing.Image
        Public Property Logotipo_ME As System.Drawing.Image
        Public Property Logotipo_MT As System.Drawing.Image
        Public Property Logotipo_FSE As System.Drawing.Image
        Public Property LogotipoEscola_Direita As Boolean

        Public Sub New(ByVal logotipoEscola As System.Drawing.Image, ByVal logotipoME As System.Drawing.Image, ByVal logotipoMT As System.Drawing.Image, ByVal logotipoFSE As System.Drawing.Image, ByVal logotipoEscolaDireita As Boolean)
            Me.Logotipo_Escola = logotipoEscola
            Me.Logotipo_ME = logotipoME
            Me.Logotipo_MT = logotipoMT
            Me.Logotipo_FSE = logotipoFSE
            Me.LogotipoEscola_Direita = logotipoEscolaDireita
        End Sub

    End Class
End Namespace
