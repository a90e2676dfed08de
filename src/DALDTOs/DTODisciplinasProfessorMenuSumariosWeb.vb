Namespace DALDTOs
    ''' <summary>
    ''' A subject entry of the teacher's lesson-summary menu. Chave identifies the entry (subject
    ''' and shift, or a joint-lessons group); Ordem_Disciplina is the order shown.
    ''' </summary>
    Public Class DTODisciplinasProfessorMenuSumariosWeb

        Public Property IDDisciplina As Integer
        Public Property Disciplina As String
        Public Property FK_OfertaTurno As Integer
        Public Property Chave As String
        Public Property IDTurma As Integer
        Public Property Ordem_Disciplina As Integer

        Public Sub New(ByVal idDisciplina As Integer, ByVal disciplina As String, ByVal idOfertaTurno As Integer, ByVal chave As String, ByVal idTurma As Integer, ByVal ordem As Integer)
            Me.IDDisciplina = idDisciplina
            Me.Disciplina = disciplina
            Me.FK_OfertaTurno = idOfertaTurno
            Me.Chave = chave
            Me.IDTurma = idTurma
            Me.Ordem_Disciplina = ordem
        End Sub

    End Class
End Namespace
