Namespace DALDTOs
    ''' <summary>
    ''' One school year of a student's school path. Historico is True for rows from the stored
    ''' history (with FK_Turma and FK_Matricula 0) and False for rows built from enrolments.
    ''' </summary>
    Public Class DTOPercursoEscolarAluno

        Public Property PK_PercursoEscolarAluno As Integer
        Public Property FK_Aluno As Integer
        Public Property FK_NivelEnsino As Integer
        Public Property NivelEnsino As String
        Public Property FK_AnoEscolar As Integer
        Public Property AnoEscolar As String
        ''' <summary>
        ''' The year as a number, while AnoLectivo below holds its text; both come from the caller
        ''' and are not checked against each other.
        ''' </summary>
        Public Property AnoLectivo_Inteiro As Integer
        Public Property AnoLectivo As String
        Public Property NomeEscola As String
        Public Property Historico As Boolean
        ''' <summary>
        ''' Use Historico, not a 0 here, to tell history rows apart, because the constructor accepts
        ''' any value for both keys.
        ''' </summary>
        Public Property FK_Turma As Integer
        Public Property FK_Matricula As Integer
        ''' <summary>
        ''' Set from the last constructor argument, transitaAno, as given.
        ''' </summary>
        Public Property TransitaAno As Boolean

        ''' <summary>
        ''' The parameter names do not mirror the properties: anoLectivo (Integer) fills
        ''' AnoLectivo_Inteiro, and anoLectivoTexto (String) fills AnoLectivo.
        ''' </summary>
        Public Sub New(ByVal idPercurso As Integer, ByVal idAluno As Integer, ByVal idNivelEnsino As Integer, ByVal nivelEnsino As String, ByVal idAnoEscolar As Integer, ByVal anoEscolar As String, ByVal anoLectivo As Integer, ByVal anoLectivoTexto As String, ByVal nomeEscola As String, ByVal historico As Boolean, ByVal idTurma As Integer, ByVal idMatricula As Integer, ByVal transitaAno As Boolean)
            Me.PK_PercursoEscolarAluno = idPercurso
            Me.FK_Aluno = idAluno
            Me.FK_NivelEnsino = idNivelEnsino
            Me.NivelEnsino = nivelEnsino
            Me.FK_AnoEscolar = idAnoEscolar
            Me.AnoEscolar = anoEscolar
            ' This is the Integer argument; the text goes to AnoLectivo on the next line.
            Me.AnoLectivo_Inteiro = anoLectivo
            Me.AnoLectivo = anoLectivoTexto
            Me.NomeEscola = nomeEscola
            Me.Historico = historico
            Me.FK_Turma = idTurma
            Me.FK_Matricula = idMatricula
            Me.TransitaAno = transitaAno
        End Sub

    End Class
End Namespace
