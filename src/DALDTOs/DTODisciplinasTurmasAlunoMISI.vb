Namespace DALDTOs
    ''' <summary>
    ''' A class of a student for the MISI export, with its key text, contract code and subjects.
    ''' </summary>
    Public Class DTODisciplinasTurmasAlunoMISI

        Public Property IDTurma As Integer
        Public Property Chave As String
        Public Property IDContrato As Integer
        Public Property ListaDisciplinas As List(Of DTODisciplinasTurma)

        Public Sub New(ByVal idTurma As Integer, ByVal chave As String, ByVal idContrato As Integer, ByVal listaDisciplinas As List(Of DTODisciplinasTurma))
            Me.IDTurma = idTurma
            Me.Chave = chave
            Me.IDContrato = idContrato
            Me.ListaDisciplinas = listaDisciplinas
        End Sub

    End Class
End Namespace
