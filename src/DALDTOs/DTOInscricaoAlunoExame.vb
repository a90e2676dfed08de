' Groups a student's process number and name with their per-subject exam list. The constructor
' stores the list reference it is given, not a copy.
Namespace DALDTOs
Public Class DTOInscricaoAlunoExame

    Property Processo As Integer
    Property NomeAluno As String
    Property ListaExames As List(Of DTOExamesDoAluno)

    ''' <summary>
    ''' Construtor que preenche as propriedade do model
    ''' </summary>
    Public Sub New(ByVal proc As Integer, ByVal aluno As String, ByVal lExames As List(Of DTOExamesDoAluno))
        Me.Processo = proc
        Me.NomeAluno = aluno
        Me.ListaExames = lExames
    End Sub

End Class
End Namespace
