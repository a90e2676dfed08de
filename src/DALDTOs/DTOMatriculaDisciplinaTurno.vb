Namespace DALDTOs
    ''' <summary>
    ''' An enrolment line of a subject with its shift: line, enrolment, shift number, process
    ''' number, class number, shift key and student name.
    ''' </summary>
    Public Class DTOMatriculaDisciplinaTurno

        Public Property PK_LinhaMatricula As Integer
        Public Property PK_Matricula As Integer
        Public Property Turno As Integer
        Public Property Processo As Integer
        Public Property NumOrdem As Integer
        Public Property PK_OfertaTurno As Integer
        Public Property NovoTurno As Integer
        Public Property Nome As String

        ''' <summary>
        ''' The caller passes 0 for NovoTurno.
        ''' </summary>
        Public Sub New(ByVal idLinhaMatricula As Integer, ByVal idMatricula As Integer, ByVal turno As Integer, ByVal processo As Integer, ByVal numOrdem As Integer, ByVal idOfertaTurno As Integer, ByVal novoTurno As Integer, ByVal nome As String)
            Me.PK_LinhaMatricula = idLinhaMatricula
            Me.PK_Matricula = idMatricula
            Me.Turno = turno
            Me.Processo = processo
            Me.NumOrdem = numOrdem
            Me.PK_OfertaTurno = idOfertaTurno
            Me.NovoTurno = novoTurno
            Me.Nome = nome
        End Sub

    End Class
End Namespace
