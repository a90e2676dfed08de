' Sorts DTOEvento items in descending order: a greater Data comes first, and when Data is equal a
' higher FK_TempoLectivo comes first.
Imports System.Collections.Generic

Imports RecorrenteService.DALDTOs

''' <summary>
''' Comparador de dates
''' </summary>

Namespace DALDTOs

Public Class ComparadorDTOEventoDecrescenteDataTempo
    Implements IComparer(Of DTOEvento)

    Public Function Compare(ByVal x As DTOEvento, ByVal y As DTOEvento) As Integer Implements System.Collections.Generic.IComparer(Of DTOEvento).Compare

        If x.Data > y.Data Then
            Return -1
        ElseIf x.Data < y.Data Then
            Return 1
        Else
            ' Tie-break for equal Data, also descending, so FK_TempoLectivo 5 and 2 order as 5, 2.
            If x.FK_TempoLectivo > y.FK_TempoLectivo Then
                Return -1
            ElseIf x.FK_TempoLectivo < y.FK_TempoLectivo Then
                Return 1
            Else
                Return 0

            End If
        End If

    End Function
End Class
End Namespace
