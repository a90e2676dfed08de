Namespace DALDTOs
    ''' <summary>
    ''' One lesson slot (Tempo) of a class's weekly timetable, with the lessons of each weekday from
    ''' Monday (Segunda) to Saturday (Sabado). A day with no lesson in the slot has an empty list,
    ''' never Nothing.
    ''' </summary>
    Public Class DTOHorarioSemanal

        Public Property Tempo As Integer
        Public Property Segunda As DiaHorario
        Public Property Terca As DiaHorario
        Public Property Quarta As DiaHorario
        Public Property Quinta As DiaHorario
        Public Property Sexta As DiaHorario
        Public Property Sabado As DiaHorario

        Public Sub New(ByVal tempo As Integer)
            Me.Tempo = tempo
            Me.Segunda = New DiaHorario()
            Me.Terca = New DiaHorario()
            Me.Quarta = New DiaHorario()
            Me.Quinta = New DiaHorario()
            Me.Sexta = New DiaHorario()
            Me.Sabado = New DiaHorario()
        End Sub

        ''' <summary>
        ''' The day for a weekday, or Nothing for Sunday, which the timetable does not show.
        ''' </summary>
        Public Function Dia(ByVal diaSemana As DayOfWeek) As DiaHorario
            Select Case diaSemana
                Case DayOfWeek.Monday : Return Segunda
                Case DayOfWeek.Tuesday : Return Terca
                Case DayOfWeek.Wednesday : Return Quarta
                Case DayOfWeek.Thursday : Return Quinta
                Case DayOfWeek.Friday : Return Sexta
                Case DayOfWeek.Saturday : Return Sabado
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' The lessons of one weekday in the slot. Several lessons (for example two shifts of a
        ''' class in different rooms) can share a slot.
        ''' </summary>
        Public Class DiaHorario
            Public Property DetalhesHorario As New List(Of DetalheHorario)
        End Class

        ''' <summary>
        ''' One lesson: the subject's abbreviation and the room's abbreviation (empty when no room is
        ''' known).
        ''' </summary>
        Public Class DetalheHorario
            Public Property SiglaDisciplina As String
            Public Property AbreviaturaSala As String

            Public Sub New(ByVal siglaDisciplina As String, ByVal abreviaturaSala As String)
                Me.SiglaDisciplina = siglaDisciplina
                Me.AbreviaturaSala = abreviaturaSala
            End Sub
        End Class

    End Class
End Namespace
