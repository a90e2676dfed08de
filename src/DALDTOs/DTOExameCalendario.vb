' Carries the calendar data of one exam for a discipline and module: the written exam's date, hour
' and room, the oral exam's date, hour and room, a flag for whether an oral exam applies, and
' lists of teachers and rooms. The constructor copies each argument into its property without
' checks, so the oral fields are filled whatever the flag says and both lists keep the references
' passed in.
Imports System.Collections.Generic
Imports InovarRecorrenteDAL

Namespace DALDTOs
	Public Class DTOExameCalendario

		Property SujeitoExameOral As Boolean
		Property Disciplina As String
		Property Modulo As String
		Property DataExEscrito As Date
		Property HoraExEscrito As String
		Property SalaExEscrito As String
		Property ListaProfessores As List(Of DALIDENT.Professor)
		Property DataExOral As Date
		Property HoraExOral As String
		Property SalaExOral As String
		Property ListaSala As List(Of DTOSala)

		''' <summary>
		''' The parameter order differs from the property order: the oral flag and the room list
		''' come last, so callers must pass them in that position.
		''' </summary>
		Public Sub New(ByVal nomeDisciplina As String, _
					   ByVal modExame As String, _
					   ByVal dataExameEscrito As Date, _
					   ByVal horaExameEscrito As String, _
					   ByVal salaExameEscrito As String, _
					   ByVal lProfs As List(Of DALIDENT.Professor), _
					   ByVal dataExameOral As Date, _
					   ByVal horaExameOral As String, _
					   ByVal salaExameOral As String, _
					   ByVal exameOral As Boolean, _
		   ByVal lSala As List(Of DTOSala))
			Me.ListaSala = lSala
			Me.SujeitoExameOral = exameOral
			Me.Disciplina = nomeDisciplina
			Me.Modulo = modExame
			Me.DataExEscrito = dataExameEscrito
			Me.HoraExEscrito = horaExameEscrito
			Me.SalaExEscrito = salaExameEscrito
			Me.ListaProfessores = lProfs
			Me.DataExOral = dataExameOral
			Me.HoraExOral = horaExameOral
			Me.SalaExOral = salaExameOral
		End Sub

	End Class
End Namespace
