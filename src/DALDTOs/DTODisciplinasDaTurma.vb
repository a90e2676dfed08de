Namespace DALDTOs
    ''' <summary>
    ''' A subject offered to a class: its offer, subject, option group, name, hours, number of
    ''' shifts and lessons, curriculum row, order, teacher and training component.
    ''' PK_OfertaCurricular 0 means the offer is not saved yet.
    ''' </summary>
    Public Class DTODisciplinasDaTurma

        Public Property PK_OfertaCurricular As Integer
        Public Property FK_Disciplina As Integer
        Public Property FK_GrupoOpcaoDisciplinar As Integer
        Public Property NomeDisciplina As String
        Public Property CargaHoraria As Double
        Public Property Turnos As Integer
        Public Property Tempos As Double
        Public Property FK_MatrizCurricular As Integer
        Public Property Ordem As Integer
        Public Property NomeProfessor As String
        Public Property FK_Componente As Integer

        Public Sub New(ByVal idOfertaCurricular As Integer, ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal nomeDisciplina As String, ByVal cargaHoraria As Double, ByVal turnos As Integer, ByVal tempos As Double, ByVal idMatriz As Integer, ByVal ordem As Integer, ByVal nomeProfessor As String, ByVal idComponente As Integer)
            Me.PK_OfertaCurricular = idOfertaCurricular
            Me.FK_Disciplina = idDisciplina
            Me.FK_GrupoOpcaoDisciplinar = idGrupo
            Me.NomeDisciplina = nomeDisciplina
            Me.CargaHoraria = cargaHoraria
            Me.Turnos = turnos
            Me.Tempos = tempos
            Me.FK_MatrizCurricular = idMatriz
            Me.Ordem = ordem
            Me.NomeProfessor = nomeProfessor
            Me.FK_Componente = idComponente
        End Sub

    End Class
End Namespace
