Namespace DALDTOs
    ''' <summary>
    ''' A recovery test of the student statute for one subject of an enrolment, with the absences it
    ''' recovers. Data_Medida is the date as text.
    ''' </summary>
    Public Class DTOEstatutoAlunoProvaRecup

        Public Property PK_EstatutoAlunoProvaRecuperacao As Integer
        Public Property FK_Matricula As Integer
        ''' <summary>
        ''' The field has the same name as the corrective measure's date field but holds the date of
        ''' the recovery test. It is text and is not parsed here.
        ''' </summary>
        Public Property Data_Medida As String
        Public Property FK_MatrizCurricular As Integer
        Public Property FK_Disciplina As Integer
        Public Property NomeDisciplina As String
        Public Property Descricao_Modalidade As String
        Public Property Descricao_Avaliacao As String
        ''' <summary>
        ''' Both counts are plain Integers with no range check, so zero or negative values are kept
        ''' as passed.
        ''' </summary>
        Public Property Faltas_Justificadas As Integer
        Public Property Faltas_Injustificadas As Integer

        ''' <summary>
        ''' The ten parameters follow the same order and types as DTOEstatoAlunoMedidasCorr, so one
        ''' row layout can build either class. Because the ids and counts are all Integer, a
        ''' misplaced argument compiles and goes unnoticed.
        ''' </summary>
        Public Sub New(ByVal idProva As Integer, ByVal idMatricula As Integer, ByVal data As String, ByVal idMatriz As Integer, ByVal idDisciplina As Integer, ByVal nomeDisciplina As String, ByVal modalidade As String, ByVal avaliacao As String, ByVal faltasJustificadas As Integer, ByVal faltasInjustificadas As Integer)
            Me.PK_EstatutoAlunoProvaRecuperacao = idProva
            Me.FK_Matricula = idMatricula
            Me.Data_Medida = data
            Me.FK_MatrizCurricular = idMatriz
            Me.FK_Disciplina = idDisciplina
            Me.NomeDisciplina = nomeDisciplina
            Me.Descricao_Modalidade = modalidade
            Me.Descricao_Avaliacao = avaliacao
            Me.Faltas_Justificadas = faltasJustificadas
            Me.Faltas_Injustificadas = faltasInjustificadas
        End Sub

    End Class
End Namespace
