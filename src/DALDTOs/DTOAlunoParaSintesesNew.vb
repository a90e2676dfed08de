Namespace DALDTOs
    ''' <summary>
    ''' One enrolment line of a class offering, with its student, age, class number and status, as
    ''' listed for the syntheses.
    ''' </summary>
    Public Class DTOAlunoParaSintesesNew

        ''' <summary>
        ''' Key of the enrolment; IDLinhaMatricula below holds a separate key, for the enrolment
        ''' line.
        ''' </summary>
        Public Property IDMatricula As Integer
        Public Property IDAluno As Integer
        Public Property Nome As String
        Public Property Idade As Integer
        Public Property NumeroOrdem As Integer
        Public Property NumeroProcesso As Integer
        Public Property IDSituacao As Integer
        Public Property Situacao As String
        Public Property IDLinhaMatricula As Integer
        Public Property IDOfertaCurricular As Integer

        ''' <summary>
        ''' VB names are not case-sensitive, so each parameter hides the property of the same name.
        ''' Me. is what makes these assignments reach the properties: without it, each line would
        ''' assign a parameter to itself and leave the property at its default.
        ''' </summary>
        Public Sub New(ByVal idMatricula As Integer, ByVal idAluno As Integer, ByVal nome As String, ByVal idade As Integer, ByVal numeroOrdem As Integer, ByVal numeroProcesso As Integer, ByVal idSituacao As Integer, ByVal situacao As String, ByVal idLinhaMatricula As Integer, ByVal idOfertaCurricular As Integer)
            Me.IDMatricula = idMatricula
            Me.IDAluno = idAluno
            Me.Nome = nome
            Me.Idade = idade
            Me.NumeroOrdem = numeroOrdem
            Me.NumeroProcesso = numeroProcesso
            Me.IDSituacao = idSituacao
            Me.Situacao = situacao
            Me.IDLinhaMatricula = idLinhaMatricula
            Me.IDOfertaCurricular = idOfertaCurricular
        End Sub

    End Class
End Namespace
