Namespace DALDTOs
    ''' <summary>
    ''' The hours of one curriculum row in one school year of the course.
    ''' </summary>
    Public Class DTODistribuicaoDaMatrizNew

        Public Property PK_DistribuicaoCurricular As Integer
        Public Property FK_MatrizCurricular As Integer
        Public Property Ano As Integer
        Public Property Ordem As Integer
        Public Property CargaHoraria As Integer

        Public Sub New(ByVal idDistribuicao As Integer, ByVal idMatriz As Integer, ByVal ano As Integer, ByVal ordem As Integer, ByVal cargaHoraria As Integer)
            Me.PK_DistribuicaoCurricular = idDistribuicao
            Me.FK_MatrizCurricular = idMatriz
            Me.Ano = ano
            Me.Ordem = ordem
            Me.CargaHoraria = cargaHoraria
        End Sub

    End Class
End Namespace
