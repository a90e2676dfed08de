Namespace DALDTOs
    ''' <summary>
    ''' One page of the list of students by regime: the table of students and grades, and the
    ''' subject abbreviations in the order of its subject columns.
    ''' </summary>
    Public Class DTOListagemAlunosRegime

        Public Property Tabela As DataTable
        Public Property ListaSiglas As List(Of String)

        Public Sub New(ByVal tabela As DataTable, ByVal listaSiglas As List(Of String))
            Me.Tabela = tabela
            Me.ListaSiglas = listaSiglas
        End Sub

    End Class
End Namespace
