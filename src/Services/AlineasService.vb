Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
    ''' <summary>
    ''' The assessment criteria (alíneas) whose code is shown instead of a grade, for example on a
    ''' module with no grade yet.
    ''' </summary>
    Public Class AlineasService

        ''' <summary>
        ''' Every criterion, in code (Sigla) order. The reports look criteria up in this list by key,
        ''' so all of them are returned.
        ''' </summary>
        Public Function ListAlineas() As List(Of Alinea)
            Return New AlineaCollection().Load().GetList().OrderBy(Function(a) a.Sigla).ToList()
        End Function

    End Class
End Namespace
