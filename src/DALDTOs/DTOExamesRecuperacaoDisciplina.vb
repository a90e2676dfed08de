' Carries one recovery exam of a discipline: the modules string, the written and oral exam date,
' hour and room, an oral-exam flag, one teacher name alongside a teacher list, and the rooms.
' GestaoSalasService.GuardaSalasNoExame compares Modulos with the stored exam's IDsModulos column
' and reads ListaSalas for the room names and the Lutacao and Ordem values it writes. The
' constructor copies its arguments as given.
Imports System.Collections.Generic
Imports InovarRecorrenteDAL
Namespace DALDTOs
	Public Class DTOExamesRecuperacaoDisciplina

		Property SujeitoExameOral As Boolean
		Property Modulos As String
		Property DataExEscrito As Date
		Property HoraExEscrito As String
		Property SalaExEscrito As String
		Property Professor As String
		Property ListaProfessores As List(Of DALIDENT.Professor)
		Property DataExOral As Date
		Property HoraExOral As String
		Property SalaExOral As String
		Property ListaSalas As List(Of DTOSala)

		Public Sub New(ByVal mods As String, _
						ByVal dataExameEscrito As Date, _
						ByVal horaExameEscrito As String, _
						ByVal salaExameEscrito As String, _
						ByVal nome1Professor As String, _
						ByVal lProfs As List(Of DALIDENT.Professor), _
						ByVal dataExameOral As Date, _
						ByVal horaExameOral As String, _
						ByVal salaExameOral As String, _
						ByVal exameOral As Boolean, _
			  ByVal lSalas As List(Of DTOSala))
			Me.ListaSalas = lSalas
			Me.SujeitoExameOral = exameOral
			Me.Modulos = mods
			Me.DataExEscrito = dataExameEscrito
			Me.HoraExEscrito = horaExameEscrito
			Me.SalaExEscrito = salaExameEscrito
			Me.Professor = nome1Professor
			Me.ListaProfessores = lProfs
			Me.DataExOral = dataExameOral
			Me.HoraExOral = horaExameOral
			Me.SalaExOral = salaExameOral
		End Sub

	End Class
End Namespace
