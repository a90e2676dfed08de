Namespace DALDTOs
    ''' <summary>
    ''' A teacher's shift in a group of joint lessons, with the class, shift label, subject and year
    ''' shown. In the list of groups FK_Turma holds the negated group row key.
    ''' </summary>
    Public Class DTOGrupoAulasConjuntas

        Public Property PK_GrupoAulasConjuntas As Integer
        Public Property FK_OfertaProfessor As Integer
        Public Property Grupo As Integer
        Public Property FK_Turma As Integer
        Public Property NomeTurno As String
        Public Property IDDisciplina As Integer
        Public Property Disciplina As String
        Public Property IDAno As Integer

        Public Sub New(ByVal idGrupoAulasConjuntas As Integer, ByVal idOfertaProfessor As Integer, ByVal grupo As Integer, ByVal idTurma As Integer, ByVal nomeTurno As String, ByVal idDisciplina As Integer, ByVal disciplina As String, ByVal idAno As Integer)
            Me.PK_GrupoAulasConjuntas = idGrupoAulasConjuntas
            Me.FK_OfertaProfessor = idOfertaProfessor
            Me.Grupo = grupo
            Me.FK_Turma = idTurma
            Me.NomeTurno = nomeTurno
            Me.IDDisciplina = idDisciplina
            Me.Disciplina = disciplina
            Me.IDAno = idAno
        End Sub

    End Class
End Namespace
