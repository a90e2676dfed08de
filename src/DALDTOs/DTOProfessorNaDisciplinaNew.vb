Namespace DALDTOs
    ''' <summary>
    ''' A teacher assigned to a shift of a subject in a class. PK_ProfessorTurno 0 means a new
    ''' assignment; saving it writes the new key back.
    ''' </summary>
    Public Class DTOProfessorNaDisciplinaNew

        Public Property FK_OfertaTurno As Integer
        Public Property FK_Professor As Integer
        Public Property NomeProfessor As String
        Public Property NumeroTurno As Integer
        Public Property PK_ProfessorTurno As Integer
        Public Property DataInicio As Date
        Public Property DataFim As Date
        Public Property ProfActivo As Boolean

        Public Sub New(ByVal idOfertaTurno As Integer, ByVal idProfessor As Integer, ByVal nomeProfessor As String, ByVal numeroTurno As Integer, ByVal idProfessorTurno As Integer, ByVal dataInicio As Date, ByVal dataFim As Date, ByVal profActivo As Boolean)
            Me.FK_OfertaTurno = idOfertaTurno
            Me.FK_Professor = idProfessor
            Me.NomeProfessor = nomeProfessor
            Me.NumeroTurno = numeroTurno
            Me.PK_ProfessorTurno = idProfessorTurno
            Me.DataInicio = dataInicio
            Me.DataFim = dataFim
            Me.ProfActivo = profActivo
        End Sub

    End Class
End Namespace
