Namespace DALDTOs
    ''' <summary>
    ''' An event of a student's calendar (absence, behaviour, agenda entry or notification) on a
    ''' date and, for absences, a lesson slot.
    ''' </summary>
    Public Class DTOEvento

        Public Property Data As Date
        Public Property FK_TempoLectivo As Integer
        Public Property Titulo As String
        Public Property Tipo As Services.UtilService.ClassesEventos
        Public Property Descricao As String

        Public Sub New(ByVal data As Date, ByVal idTempoLectivo As Integer, ByVal titulo As String, ByVal tipo As Services.UtilService.ClassesEventos, ByVal descricao As String)
            Me.Data = data
            Me.FK_TempoLectivo = idTempoLectivo
            Me.Titulo = titulo
            Me.Tipo = tipo
            Me.Descricao = descricao
        End Sub

    End Class
End Namespace
