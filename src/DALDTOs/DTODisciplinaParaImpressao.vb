Namespace DALDTOs
    ''' <summary>
    ''' A subject offered for a print-out. Chave joins the subject and option-group ids as text;
    ''' IDMatriz is the curriculum row whose enrolments are printed.
    ''' </summary>
    Public Class DTODisciplinaParaImpressao

        Public Property Chave As String
        Public Property IDDisc As Integer
        Public Property IDGrupo As Integer
        Public Property IDMatriz As Integer
        Public Property IDCurso As Integer
        Public Property Sigla As String
        Public Property Ordem As Integer

        Public Sub New(ByVal chave As String, ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal idMatriz As Integer, ByVal idCurso As Integer, ByVal sigla As String, ByVal ordem As Integer)
            Me.Chave = chave
            Me.IDDisc = idDisciplina
            Me.IDGrupo = idGrupo
            Me.IDMatriz = idMatriz
            Me.IDCurso = idCurso
            Me.Sigla = sigla
            Me.Ordem = ordem
        End Sub

    End Class
End Namespace
