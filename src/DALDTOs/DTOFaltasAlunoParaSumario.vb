Namespace DALDTOs
    ''' <summary>
    ''' A student of a lesson summary with the absences marked in that lesson: each Falta_ field is
    ''' 1 when that kind of absence is marked, else 0. PK_LinhaMatriculaFalta is 0 when the student
    ''' has no absence that day.
    ''' </summary>
    Public Class DTOFaltasAlunoParaSumario

        Public Property PK_LinhaMatriculaFalta As Integer
        Public Property FK_LinhaMatricula As Integer
        Public Property FK_Aluno As Integer
        Public Property NomeAluno As String
        Public Property Processo As Integer
        Public Property NumOrdem As Integer
        Public Property Falta_Injustificada As Integer
        Public Property Falta_Justificada As Integer
        Public Property Falta_Material As Integer
        Public Property Falta_Disciplinar As Integer

        Public Sub New(ByVal idLinhaMatriculaFalta As Integer, ByVal idLinhaMatricula As Integer, ByVal idAluno As Integer, ByVal nomeAluno As String, ByVal processo As Integer, ByVal numOrdem As Integer, ByVal faltaInjustificada As Integer, ByVal faltaJustificada As Integer, ByVal faltaMaterial As Integer, ByVal faltaDisciplinar As Integer)
            Me.PK_LinhaMatriculaFalta = idLinhaMatriculaFalta
            Me.FK_LinhaMatricula = idLinhaMatricula
            Me.FK_Aluno = idAluno
            Me.NomeAluno = nomeAluno
            Me.Processo = processo
            Me.NumOrdem = numOrdem
            Me.Falta_Injustificada = faltaInjustificada
            Me.Falta_Justificada = faltaJustificada
            Me.Falta_Material = faltaMaterial
            Me.Falta_Disciplinar = faltaDisciplinar
        End Sub

    End Class
End Namespace
