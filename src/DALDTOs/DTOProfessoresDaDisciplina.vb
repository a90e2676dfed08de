Namespace DALDTOs
    ''' <summary>
    ''' A teacher assigned to a shift of a subject, with the assignment period, whether it is active
    ''' and the teacher replaced (Nothing when none).
    ''' </summary>
    Public Class DTOProfessoresDaDisciplina

        Public Property PK_ProfessorTurno As Integer
        Public Property FK_OfertaTurno As Integer
        Public Property NumeroTurno As Integer
        Public Property FK_Professor As Integer
        Public Property NomeProfessor As String
        Public Property DataInicio As Date
        Public Property DataFim As Date
        Public Property Activo As Boolean
        Public Property FK_ProfessorSubstitui As Integer?

        Public Sub New(ByVal idProfessorTurno As Integer, ByVal idOfertaTurno As Integer, ByVal numeroTurno As Integer, ByVal idProfessor As Integer, ByVal nomeProfessor As String, ByVal dataInicio As Date, ByVal dataFim As Date, ByVal activo As Boolean, ByVal idProfessorSubstitui As Integer?)
            Me.PK_ProfessorTurno = idProfessorTurno
            Me.FK_OfertaTurno = idOfertaTurno
            Me.NumeroTurno = numeroTurno
            Me.FK_Professor = idProfessor
            Me.NomeProfessor = nomeProfessor
            Me.DataInicio = dataInicio
            Me.DataFim = dataFim
            Me.Activo = activo
            Me.FK_ProfessorSubstitui = idProfessorSubstitui
        End Sub

    End Class
End Namespace
