Namespace DALDTOs
    ''' <summary>
    ''' One student's grade in one module of a class offering. Nota and Data are the grade and date
    ''' on the enrolment; NotaHabilitacao and DataNota come from the student's qualification plan,
    ''' where 1900-01-01 means no date.
    ''' </summary>
    Public Class DTOAvaliacaoNew

        Public Property Pk_HabilitacaoModulo As Integer
        Public Property IDAluno As Integer
        Public Property Nome As String
        Public Property NumeroProcesso As Integer
        Public Property NumeroOrdem As Integer
        Public Property Nota As Integer
        Public Property Data As Date
        Public Property Fk_HabDisciplina As Integer
        Public Property Fk_Alinea As Integer
        Public Property Fk_LinhaMatriculaModulo As Integer
        Public Property NotaHabilitacao As Integer
        Public Property DataNota As Date

        ''' <summary>
        ''' Fk_HabDisciplina is read by name (Distinct("Fk_HabDisciplina")), so it must keep this
        ''' name.
        ''' </summary>
        Public Sub New(ByVal pkHabilitacaoModulo As Integer, ByVal idAluno As Integer, ByVal nome As String, ByVal numeroProcesso As Integer, ByVal numeroOrdem As Integer, ByVal nota As Integer, ByVal data As Date, ByVal idHabDisciplina As Integer, ByVal idAlinea As Integer, ByVal idLinhaMatriculaModulo As Integer, ByVal notaHabilitacao As Integer, ByVal dataNota As Date)
            Me.Pk_HabilitacaoModulo = pkHabilitacaoModulo
            Me.IDAluno = idAluno
            Me.Nome = nome
            Me.NumeroProcesso = numeroProcesso
            Me.NumeroOrdem = numeroOrdem
            Me.Nota = nota
            Me.Data = data
            Me.Fk_HabDisciplina = idHabDisciplina
            Me.Fk_Alinea = idAlinea
            Me.Fk_LinhaMatriculaModulo = idLinhaMatriculaModulo
            Me.NotaHabilitacao = notaHabilitacao
            Me.DataNota = dataNota
        End Sub

    End Class
End Namespace
