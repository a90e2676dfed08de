''' <summary>
''' Holds one discipline entry: a row key, the discipline, option group and component keys, and the
''' discipline name. The constructor fills it, and every property stays writable.
''' </summary>
Public Class Matriz
    Public Sub New(ByVal ID As Integer, ByVal IDDisciplina As Integer, ByVal IDGrupo As Integer, ByVal IDComponente As Integer, ByVal Disciplina As String)
        Me.ID = ID
        Me.IDDisciplina = IDDisciplina
        Me.IDGrupo = IDGrupo
        Me.IDComponente = IDComponente
        Me.Disciplina = Disciplina
    End Sub

    Public Property ID As Integer
    Public Property IDDisciplina As Integer
    Public Property IDGrupo As Integer
    Public Property IDComponente As Integer
    Public Property Disciplina As String

End Class
