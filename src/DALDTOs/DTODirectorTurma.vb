Namespace DALDTOs
    ''' <summary>
    ''' A class director with the weekday and lesson slot in which he receives the guardians.
    ''' DiaSemanaAtende is 1 (Sunday) to 7 (Saturday); DiaSemanaTexto and Horario are the texts
    ''' shown.
    ''' </summary>
    Public Class DTODirectorTurma

        Public Property IDDirectorTurma As Integer
        Public Property NomeDirectorTurma As String
        Public Property DiaSemanaAtende As Integer
        Public Property DiaSemanaTexto As String
        Public Property FK_TempoLectivoAtende As Integer
        Public Property Horario As String

        Public Sub New(ByVal idDirectorTurma As Integer, ByVal nome As String, ByVal diaSemana As Integer, ByVal diaSemanaTexto As String, ByVal idTempoLectivo As Integer, ByVal horario As String)
            Me.IDDirectorTurma = idDirectorTurma
            Me.NomeDirectorTurma = nome
            Me.DiaSemanaAtende = diaSemana
            Me.DiaSemanaTexto = diaSemanaTexto
            Me.FK_TempoLectivoAtende = idTempoLectivo
            Me.Horario = horario
        End Sub

    End Class
End Namespace
