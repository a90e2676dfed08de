Namespace DALDTOs
    ''' <summary>
    ''' A corrective measure of the student statute for one subject of an enrolment, with the
    ''' absences it recovers. Data_Medida is the date as text.
    ''' </summary>
    Public Class DTOEstatoAlunoMedidasCorr

        Public Property PK_EstatutoAlunoMedidasCorrectivas As Integer
        Public Property FK_Matricula As Integer
        ''' <summary>
        ''' The date is kept as text and is neither parsed nor validated here, so its format is
        ''' whatever the caller supplies.
        ''' </summary>
        Public Property Data_Medida As String
        ''' <summary>
        ''' The curriculum row and the subject id are stored separately, and nothing here checks
        ''' that the subject belongs to that row.
        ''' </summary>
        Public Property FK_MatrizCurricular As Integer
        Public Property FK_Disciplina As Integer
        Public Property NomeDisciplina As String
        Public Property Descricao_Modalidade As String
        Public Property Descricao_Avaliacao As String
        ''' <summary>
        ''' These two counts match Faltas_Justificadas and Faltas_Injustificadas in
        ''' DTOEstatutoAlunoProvaRecup, although the names differ. The constructor fills them from
        ''' faltasJustificadas and faltasInjustificadas.
        ''' </summary>
        Public Property RecupFaltas_Justificadas As Integer
        Public Property RecupFaltas_Injust As Integer

        ''' <summary>
        ''' The argument order matches the DTOEstatutoAlunoProvaRecup constructor position for
        ''' position. The two absence counts come last, justified before unjustified, and both are
        ''' Integer, so swapping them still compiles and is stored without any error.
        ''' </summary>
        Public Sub New(ByVal idMedida As Integer, ByVal idMatricula As Integer, ByVal data As String, ByVal idMatriz As Integer, ByVal idDisciplina As Integer, ByVal nomeDisciplina As String, ByVal modalidade As String, ByVal avaliacao As String, ByVal faltasJustificadas As Integer, ByVal faltasInjustificadas As Integer)
            Me.PK_EstatutoAlunoMedidasCorrectivas = idMedida
            Me.FK_Matricula = idMatricula
            Me.Data_Medida = data
            Me.FK_MatrizCurricular = idMatriz
            Me.FK_Disciplina = idDisciplina
            Me.NomeDisciplina = nomeDisciplina
            Me.Descricao_Modalidade = modalidade
            Me.Descricao_Avaliacao = avaliacao
            Me.RecupFaltas_Justificadas = faltasJustificadas
            Me.RecupFaltas_Injust = faltasInjustificadas
        End Sub

    End Class
End Namespace
