Namespace DALDTOs
    ''' <summary>
    ''' One vaccine of a student's vaccination record. The two dates are kept as text, as typed on
    ''' the form; an empty text means no date.
    ''' </summary>
    Public Class DTOAlunoVacinas

        Public Property PK_BoletimVacinas As Integer
        Public Property FK_Vacina As Integer
        Public Property Vacina As String
        Public Property DataTexto As String
        Public Property ProximaDoseTexto As String
        Public Property Obrigatoria As Boolean

        Public Sub New(ByVal idBoletim As Integer, ByVal idVacina As Integer, ByVal nomeVacina As String, ByVal dataUltima As String, ByVal dataProxima As String, ByVal eObrigatoria As Boolean)
            Me.PK_BoletimVacinas = idBoletim
            Me.FK_Vacina = idVacina
            Me.Vacina = nomeVacina
            Me.DataTexto = dataUltima
            Me.ProximaDoseTexto = dataProxima
            Me.Obrigatoria = eObrigatoria
        End Sub

    End Class
End Namespace
