' Holds one class row: its key, year and names as strings, the keys of two professors, a weekday
' number and a period number, and the school year. The constructor copies its nine arguments into
' auto-implemented properties without checks.
Namespace DALDTOs
Public Class DTOTurmas
    Public Sub New(PKTurma As Integer, AnoTurma As String, NomeTurma As String, NomeCurso As String, FKProfessorDirectorTurma As Integer, FKProfessorDirectorCurso As Integer, _
                   DiaAtendeDT As Integer, TempoAtendeDT As Integer, AnoLectivo As Integer)
        Me.PK_Turma = PKTurma
        Me.Ano_Turma = AnoTurma
        Me.Nome_Turma = NomeTurma
        Me.Nome_Curso = NomeCurso
        Me.FK_ProfessorDirectorTurma = FKProfessorDirectorTurma
        Me.FK_ProfessorDirectorCurso = FKProfessorDirectorCurso
        Me.DiaSemanaAtendeDT = DiaAtendeDT
        Me.TempoLectivoAtendeDT = TempoAtendeDT
        Me.Ano_Lectivo = AnoLectivo
    End Sub
    Public Property PK_Turma As Integer
    ''' <summary>
    ''' A String here, whereas DTOTurmaNew keeps its year key FK_Ano as an Integer, so values cannot
    ''' move between the two types without conversion.
    ''' </summary>
    Public Property Ano_Turma As String
    Public Property Nome_Turma As String
    Public Property Nome_Curso As String
    Public Property FK_ProfessorDirectorTurma As Integer
    Public Property FK_ProfessorDirectorCurso As Integer
    Public Property DiaSemanaAtendeDT As Integer
    Public Property TempoLectivoAtendeDT As Integer
    Public Property Ano_Lectivo As Integer

End Class
End Namespace
