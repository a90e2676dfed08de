Namespace DALDTOs
    ''' <summary>
    ''' A subject of a student's qualification record, with its final grade and modules.
    ''' PK_HabilitacoesREcorrenteDisciplina 0 means not saved yet.
    ''' </summary>
    Public Class DTOHabilitacaoDisciplina

        Public Property PK_HabilitacoesREcorrenteDisciplina As Integer
        ''' <summary>
        ''' This is the key of the qualification record that owns the row, stored apart from
        ''' FK_Disciplina. Nothing checks that the pair is consistent.
        ''' </summary>
        Public Property FK_HabilitacoesRecorrente As Integer
        Public Property FK_Disciplina As Integer
        Public Property FK_GrupoOpcaoDisciplinar As Integer
        Public Property NomeDisciplina As String
        ''' <summary>
        ''' The grade is an Integer with no range check.
        ''' </summary>
        Public Property ClassificacaoFinal As Integer
        ''' <summary>
        ''' The caller's module list is kept by reference, so later changes to it show up here, and
        ''' a Nothing list stays Nothing.
        ''' </summary>
        Public Property ListaModulos As List(Of DTOHabilitacaoDisciplinaModulo)
        ''' <summary>
        ''' FK_Componente and Ordem are the same training component and order pair that
        ''' DTODisciplinasMatriculaNew and DTODisciplinasDaTurma carry.
        ''' </summary>
        Public Property FK_Componente As Integer
        Public Property Ordem As Integer

        ''' <summary>
        ''' In the parameter list the module list comes between the grade and the component id. The
        ''' last two Integers are the component and then the order.
        ''' </summary>
        Public Sub New(ByVal idHabDisciplina As Integer, ByVal idHabilitacao As Integer, ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal nomeDisciplina As String, ByVal classificacaoFinal As Integer, ByVal listaModulos As List(Of DTOHabilitacaoDisciplinaModulo), ByVal idComponente As Integer, ByVal ordem As Integer)
            Me.PK_HabilitacoesREcorrenteDisciplina = idHabDisciplina
            Me.FK_HabilitacoesRecorrente = idHabilitacao
            Me.FK_Disciplina = idDisciplina
            Me.FK_GrupoOpcaoDisciplinar = idGrupo
            Me.NomeDisciplina = nomeDisciplina
            Me.ClassificacaoFinal = classificacaoFinal
            Me.ListaModulos = listaModulos
            Me.FK_Componente = idComponente
            Me.Ordem = ordem
        End Sub

    End Class
End Namespace
