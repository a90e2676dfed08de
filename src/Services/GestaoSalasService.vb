' Manages the rooms that can host exams and the rooms assigned to each recovery exam, working
' through the DAL record and collection types. One set of methods reads, checks, creates, edits
' and deletes SalaParaExame rows, either one key at a time or by syncing a whole list.
' GuardaSalasNoExame locates a recovery exam from the period, year, discipline and modules, then
' makes its SalaNoExame rows match the exam DTO's room list. Rooms in that list are linked to
' stored rooms by name, because DTOSala carries no key.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL

Namespace Services
	Public Class GestaoSalasService

		''' <summary>
		''' Loads only rooms whose Disponivel column is True and maps each to a DTOSala, with Ordem
		''' fixed at 0 because no exam order applies yet.
		''' </summary>
		Public Function DaListaSalasDisponiveis() As List(Of DTOSala)
			Dim lista As List(Of DTOSala) = New List(Of DTOSala)()
			Dim listaSalas As DAL.SalaParaExameCollection = New DAL.SalaParaExameCollection().Where(DAL.SalaParaExame.Columns.Disponivel, True).Load()
			For Each sp As DAL.SalaParaExame In listaSalas
				lista.Add(New DTOSala(sp.Designacao, sp.Lutacao, 0))
			Next
			Return lista
		End Function

		''' <summary>
		''' Returns every stored room, whatever its Disponivel value.
		''' </summary>
		Public Function DaListaSalasDaEscola() As List(Of DAL.SalaParaExame)
			Return (New DAL.SalaParaExameCollection()).Load().GetList()
		End Function

		Public Function VerificaSeSalaJaExiste(ByVal nomeSala As String) As Boolean
			Dim itemExists As Boolean = False
			' Loads by the Designacao column, and a key of 0 means no row matched, so the result
			' is True only when a room with that exact name is stored.
			Dim resultado = New DAL.SalaParaExame(DAL.SalaParaExame.Columns.Designacao, nomeSala)
			If (resultado Is Nothing OrElse resultado.Pk_SalaParaExame = 0) Then
				itemExists = False
			Else
				itemExists = True
			End If
			Return itemExists
		End Function

		Public Function VerificaSeSalaEmUso(ByVal idSala As Integer) As Boolean
			Dim itemExists As Boolean = False
			' A room counts as in use when at least one SalaNoExame row references it through
			' Fk_SalaParaExame.
			Dim resultado = New DAL.SalaNoExame(DAL.SalaNoExame.Columns.Fk_SalaParaExame, idSala)
			If (resultado Is Nothing OrElse resultado.Pk_SalaNoExame = 0) Then
				itemExists = False
			Else
				itemExists = True
			End If
			Return itemExists
		End Function

		''' <summary>
		''' Syncs the stored rooms with lSalas: each stored room whose key is absent from lSalas is
		''' deleted, then the list's entries are written.
		''' </summary>
		Public Sub GuardaListaSalas(lSalas As List(Of DAL.SalaParaExame))
			Dim c = New DAL.SalaParaExameCollection().Load()
			For Each aSala As DAL.SalaParaExame In c
				Dim existeNaLista = lSalas.Find(Function(x) x.Pk_SalaParaExame.Equals(aSala.Pk_SalaParaExame))
				If existeNaLista Is Nothing Then
					DAL.SalaParaExame.Delete(aSala.Pk_SalaParaExame)
				End If
			Next
			For Each salaNaLista As DAL.SalaParaExame In lSalas
				' Only entries whose key is still 0 are saved in this loop, which inserts them;
				' entries that already have a key are left as they are.
				If salaNaLista.Pk_SalaParaExame <> 0 Then
				Else
					salaNaLista.Save()
				End If
			Next
		End Sub

		Public Function GuardaSala(sala As DAL.SalaParaExame) As DAL.SalaParaExame
			sala.Save()
			Return sala
		End Function

		''' <summary>
		''' Each of these three updates loads the room by key, changes one column and saves it.
		''' </summary>
		Public Sub ActualizaLutacao(lutacao As Integer, idSala As Integer)
			Dim s As New DAL.SalaParaExame(idSala)
			s.Lutacao = lutacao
			s.Save()
		End Sub

		Public Sub ActualizaNomeSala(nome As String, idSala As Integer)
			Dim s As New DAL.SalaParaExame(idSala)
			s.Designacao = nome
			s.Save()
		End Sub

		Public Sub ActualizaDisponivel(disp As Boolean, idSala As Integer)
			Dim s As New DAL.SalaParaExame(idSala)
			s.Disponivel = disp
			s.Save()
		End Sub

		Public Sub ApagaSala(idSala As Integer)
			DAL.SalaParaExame.Delete(idSala)
		End Sub

		Public Sub GuardaSalasNoExame(exame As DTOExamesRecuperacaoDisciplina, epoca As DTOEpocaRecuperacao, ano As Integer, nomeDisciplina As String)
			' Takes the first recovery period whose Ano and NomeEpoca both match, or Nothing when
			' none does.
			Dim epocaRecup As DAL.EpocaRecuperacao = (From q As DAL.EpocaRecuperacao In DAL.DB.Select().From(DAL.EpocaRecuperacao.Schema).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(epoca.NomeEpoca).ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection)() Select q).FirstOrDefault()
			Dim nomeDisc As String = nomeDisciplina
			' A known suffix in the name selects a fixed group id and is stripped before the
			' discipline lookup; otherwise the group stays 0. For example, "Matemática (Esp. 12)"
			' gives nomeDisc "Matemática" and grupoOp 43. Each check reads the original name, so
			' if several suffixes appeared, the last matching check would set both values.
			Dim grupoOp As Integer = 0
			If nomeDisciplina.Contains(" (Geral 10/11)") Then
				grupoOp = 21
				nomeDisc = nomeDisciplina.Replace(" (Geral 10/11)", "")
			End If
			If nomeDisciplina.Contains(" (Esp. 10/11)") Then
				grupoOp = 24
				nomeDisc = nomeDisciplina.Replace(" (Esp. 10/11)", "")
			End If
			If nomeDisciplina.Contains(" (Esp. 12)") Then
				grupoOp = 43
				nomeDisc = nomeDisciplina.Replace(" (Esp. 12)", "")
			End If
			Dim disc As New DAL.Disciplina(DAL.Disciplina.Columns.NomeExtenso, nomeDisc)
			' With no matching discipline, period or exam, the method returns without changing anything.
			If disc.Pk_Disciplina = 0 OrElse epocaRecup Is Nothing Then
				Return
			End If
			' The exam must match the modules string, the discipline, the period and the group id
			' together; the first match is used.
			Dim exameR As DAL.ExameRecuperacao = (From q As DAL.ExameRecuperacao In DAL.DB.Select().From(DAL.ExameRecuperacao.Schema).Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(exame.Modulos).And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina).And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epocaRecup.Pk_EpocaRecuperacao).And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(grupoOp).ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection)() Select q).FirstOrDefault()
			If exameR Is Nothing OrElse exameR.Pk_ExameRecuperacao = 0 Then
				Return
			End If
			' Loads the exam's current room links, then only the stored rooms those links point
			' to, through their distinct room keys.
			Dim lSalasNoExame As List(Of DAL.SalaNoExame) = (New DAL.SalaNoExameCollection().Where(DAL.SalaNoExame.Columns.Fk_ExameRecuperacao, exameR.Pk_ExameRecuperacao).Load()).GetList()
			Dim lIdsSalas As IEnumerable(Of Integer) = lSalasNoExame.Distinct(DAL.SalaNoExame.Columns.Fk_SalaParaExame)
			Dim lSalasParaExame As List(Of DAL.SalaParaExame) = (New DAL.SalaParaExameCollection().Where(DAL.SalaParaExame.Columns.Pk_SalaParaExame, SubSonic.Comparison.In, lIdsSalas).Load()).GetList()
			' All stored rooms, used below to turn each DTO room name into a room key.
			Dim lSalasParaExameModelo As List(Of DAL.SalaParaExame) = (New DAL.SalaParaExameCollection().Load()).GetList()
			For Each aSala As DAL.SalaNoExame In lSalasNoExame
				Dim existeSalaParaExame = lSalasParaExame.Find(Function(x) x.Pk_SalaParaExame.Equals(aSala.Fk_SalaParaExame))
				' A link is deleted when its room's Designacao is not among the names in the DTO's
				' room list.
				Dim existeNaLista = exame.ListaSalas.Find(Function(x) x.Designacao = existeSalaParaExame.Designacao)
				If existeNaLista Is Nothing Then
					DAL.SalaNoExame.Delete(aSala.Pk_SalaNoExame)
				End If
			Next
			For Each salaNaLista As DTOSala In exame.ListaSalas
				Dim nomeSala = salaNaLista.Designacao
				' Each name in ListaSalas has to exist among the stored rooms, since its key is
				' read straight from this lookup.
				Dim salaNaEscola = lSalasParaExameModelo.Find(Function(x) x.Designacao = nomeSala)
				Dim existe = lSalasNoExame.Find(Function(x) x.Fk_SalaParaExame.Equals(salaNaEscola.Pk_SalaParaExame))
				' An existing link to the same room is updated in place, which keeps a room from
				' being linked twice to one exam; otherwise a new link is inserted.
				If existe IsNot Nothing Then
					existe.Lutacao = salaNaLista.Lutacao
					existe.Ordem = salaNaLista.Ordem
					existe.Save()
				Else
					Dim sne As New DAL.SalaNoExame
					sne.Fk_ExameRecuperacao = exameR.Pk_ExameRecuperacao
					sne.Fk_SalaParaExame = salaNaEscola.Pk_SalaParaExame
					sne.Lutacao = salaNaLista.Lutacao
					sne.Ordem = salaNaLista.Ordem
					sne.Save()
				End If
			Next
		End Sub
	End Class
End Namespace
