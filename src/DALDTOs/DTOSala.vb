' Holds a room's Designacao, Lutacao and Ordem; GestaoSalasService matches rooms by Designacao.
Imports Microsoft.VisualBasic

Namespace DALDTOs
	Public Class DTOSala
		Property Designacao As String
		Property Lutacao As Integer
		Property Ordem As Integer

		Public Sub New(ByVal Designacao As String, ByVal Lutacao As Integer, ByVal Ordem As Integer)
			Me.Designacao = Designacao
			Me.Lutacao = Lutacao
			Me.Ordem = Ordem
		End Sub
	End Class
End Namespace
