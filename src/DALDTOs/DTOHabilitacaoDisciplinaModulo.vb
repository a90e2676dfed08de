Namespace DALDTOs
    ''' <summary>
    ''' A module of a subject in a student's qualification record: grade, grade date (1900-01-01 for
    ''' none), how it was obtained, the module's name and code, and its situation.
    ''' </summary>
    Public Class DTOHabilitacaoDisciplinaModulo

        ''' <summary>
        ''' Key of this module row, taken from the first constructor argument, idHabModulo.
        ''' </summary>
        Public Property PK_HabilitacaoDisciplinaModulo As Integer
        ''' <summary>
        ''' Key of the owning subject row (idHabDisciplina in the constructor), not of the whole
        ''' qualification record.
        ''' </summary>
        Public Property FK_HabilitacoesDisciplinas As Integer
        Public Property FK_Modulo As Integer
        ''' <summary>
        ''' A whole-number grade; no fractional part can be held here.
        ''' </summary>
        Public Property Nota As Integer
        ''' <summary>
        ''' A Date is a value type and can never be Nothing, so the no-date case is the 1900-01-01
        ''' value itself.
        ''' </summary>
        Public Property DataNota As Date
        ''' <summary>
        ''' ProvaRecuperacao and NotaEquivalencia are separate flags, and nothing here stops both
        ''' being True.
        ''' </summary>
        Public Property ProvaRecuperacao As Boolean
        Public Property NotaEquivalencia As Boolean
        Public Property Designacao As String
        Public Property Codigo As String
        Public Property FK_Situacao As Integer
        Public Property AprovacaoAdm As Boolean

        ''' <summary>
        ''' Each argument goes into the property in the same position, with no checks; the two
        ''' Boolean arguments sit side by side, so swapping them still compiles.
        ''' </summary>
        Public Sub New(ByVal idHabModulo As Integer, ByVal idHabDisciplina As Integer, ByVal idModulo As Integer, ByVal nota As Integer, ByVal dataNota As Date, ByVal provaRecuperacao As Boolean, ByVal notaEquivalencia As Boolean, ByVal designacao As String, ByVal codigo As String, ByVal idSituacao As Integer, ByVal aprovacaoAdministrativa As Boolean)
            Me.PK_HabilitacaoDisciplinaModulo = idHabModulo
            Me.FK_HabilitacoesDisciplinas = idHabDisciplina
            Me.FK_Modulo = idModulo
            Me.Nota = nota
            Me.DataNota = dataNota
            Me.ProvaRecuperacao = provaRecuperacao
            Me.NotaEquivalencia = notaEquivalencia
            Me.Designacao = designacao
            Me.Codigo = codigo
            Me.FK_Situacao = idSituacao
            Me.AprovacaoAdm = aprovacaoAdministrativa
        End Sub

    End Class
End Namespace
