Imports InovarRecorrenteDAL.DAL

Namespace Services
    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' The sort key of a curriculum row: its Ordem. DaListaAlunosPorRegime orders the subject
        ''' columns with it (OrderBy(AddressOf GetOrdem)).
        ''' </summary>
        Private Function GetOrdem(ByVal matriz As MatrizCurricular) As Integer
            Return matriz.Ordem
        End Function

    End Class
End Namespace
