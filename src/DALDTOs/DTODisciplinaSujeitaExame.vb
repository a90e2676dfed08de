' Holds just a discipline name, set once through the constructor.
Imports Microsoft.VisualBasic

Namespace DALDTOs
	Public Class DTODisciplinaSujeitaExame
		Property NomeDisciplina As String

		Public Sub New(ByVal disciplina As String)
			Me.NomeDisciplina = disciplina
		End Sub
	End Class
End Namespace
