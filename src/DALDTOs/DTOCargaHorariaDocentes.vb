Namespace DALDTOs
    ''' <summary>
    ''' The hours a teacher gives in one subject and shift of a class, with the names shown in the
    ''' list. PK_CargaHorariaProfessor is 0 when no hours were stored yet.
    ''' </summary>
    Public Class DTOCargaHorariaDocentes

        Public Property PK_CargaHorariaProfessor As Integer
        Public Property FK_Turma As Integer
        Public Property FK_Disciplina As Integer
        Public Property FK_OfertaTurno As Integer
        Public Property FK_Professor As Integer
        Public Property Ano As String
        Public Property Turma As String
        Public Property Curso As String
        Public Property Disciplina As String
        Public Property Carga_Horaria As Double

        Public Sub New(ByVal idCargaHoraria As Integer, ByVal idTurma As Integer, ByVal idDisciplina As Integer, ByVal idTurno As Integer, ByVal idProfessor As Integer, ByVal ano As String, ByVal turma As String, ByVal curso As String, ByVal disciplina As String, ByVal carga As Double)
            Me.PK_CargaHorariaProfessor = idCargaHoraria
            Me.FK_Turma = idTurma
            Me.FK_Disciplina = idDisciplina
            Me.FK_OfertaTurno = idTurno
            Me.FK_Professor = idProfessor
            Me.Ano = ano
            Me.Turma = turma
            Me.Curso = curso
            Me.Disciplina = disciplina
            Me.Carga_Horaria = carga
        End Sub

    End Class
End Namespace
