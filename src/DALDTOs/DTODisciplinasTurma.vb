Namespace DALDTOs
    ''' <summary>
    ''' A subject of a class as listed for the timetable and MISI export: hours, number of lessons,
    ''' order, shift numbers and short name. TurnosTexto and NumeroTurnos hold the highest shift
    ''' number as text and as a number.
    ''' </summary>
    Public Class DTODisciplinasTurma

        Public Property IDDisciplina As Integer
        Public Property NomeDisciplina As String
        Public Property CargaHoraria As Double
        Public Property Tempos As Double
        Public Property Ordem As Integer
        Public Property TurnosTexto As String
        Public Property Sinal As String
        Public Property IDOfertaCurricular As Integer
        Public Property NumeroTurnos As Integer
        Public Property NomeAbreviado As String
        Public Property TemposMarcados As Integer

        ''' <summary>
        ''' The callers pass 0 for TemposMarcados.
        ''' </summary>
        Public Sub New(ByVal idDisciplina As Integer, ByVal nomeDisciplina As String, ByVal cargaHoraria As Double, ByVal tempos As Double, ByVal ordem As Integer, ByVal turnosTexto As String, ByVal sinal As String, ByVal idOfertaCurricular As Integer, ByVal numeroTurnos As Integer, ByVal nomeAbreviado As String, ByVal temposMarcados As Integer)
            Me.IDDisciplina = idDisciplina
            Me.NomeDisciplina = nomeDisciplina
            Me.CargaHoraria = cargaHoraria
            Me.Tempos = tempos
            Me.Ordem = ordem
            Me.TurnosTexto = turnosTexto
            Me.Sinal = sinal
            Me.IDOfertaCurricular = idOfertaCurricular
            Me.NumeroTurnos = numeroTurnos
            Me.NomeAbreviado = nomeAbreviado
            Me.TemposMarcados = temposMarcados
        End Sub

    End Class
End Namespace
