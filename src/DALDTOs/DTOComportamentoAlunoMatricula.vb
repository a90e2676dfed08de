Namespace DALDTOs
    ''' <summary>
    ''' One behaviour record of an enrolment, with the teacher and the subject it was written for.
    ''' DataTexto holds only the time part of the record's date, or is empty.
    ''' </summary>
    Public Class DTOComportamentoAlunoMatricula

        Public Property Pk_MatriculaComportamentoAluno As Integer
        Public Property Fk_Matricula As Integer
        Public Property Comportamento As String
        Public Property Grau As Integer
        Public Property Data As Date
        Public Property DataTexto As String
        Public Property Fk_Professor As Integer
        Public Property NomeProfessor As String
        Public Property FK_Disciplina As Integer
        Public Property NomeDisciplina As String

        Public Sub New(ByVal idComportamento As Integer, ByVal idMatricula As Integer, ByVal comportamento As String, ByVal grau As Integer, ByVal data As Date, ByVal hora As String, ByVal idProfessor As Integer, ByVal nomeProfessor As String, ByVal idDisciplina As Integer, ByVal nomeDisciplina As String)
            Me.Pk_MatriculaComportamentoAluno = idComportamento
            Me.Fk_Matricula = idMatricula
            Me.Comportamento = comportamento
            Me.Grau = grau
            Me.Data = data
            Me.DataTexto = hora
            Me.Fk_Professor = idProfessor
            Me.NomeProfessor = nomeProfessor
            Me.FK_Disciplina = idDisciplina
            Me.NomeDisciplina = nomeDisciplina
        End Sub

    End Class
End Namespace
