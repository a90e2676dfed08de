Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarMais.Core.Extensions.Data
Imports RecorrenteService.DALDTOs
Imports SubSonic.DB
Imports System.Data.SqlClient
Imports SubSonic

Namespace Services

''' <summary>
''' Stores IPv4 ranges per school, each a three-octet prefix plus an inclusive span for the fourth
''' octet, and checks addresses against them.
''' </summary>
Public Class GamaIPService

    Function DaListaGamasIP(ByVal IDEscola As Integer) As List(Of DTOGamaIP)
        Dim lst As New List(Of DTOGamaIP)
        ' Reads every range row of the given school; a school with none yields an empty list.
        Dim ds = InovarRecorrenteDAL.DAL.DB.Select().From(GamaIP.Schema).Where(GamaIP.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteDataSet
        For Each linha As Data.DataRow In ds.Tables(0).Rows
            ' Constructor arguments follow the row: key, prefix text, start, end, fixed flag.
            lst.Add(New DTOGamaIP(linha("PK_GamaIP"), linha("IPParte_I_II_III"), linha("IPParte_Iv_Inicio"), linha("IPParte_Iv_Fim"), linha("IPFixo")))
        Next
        Return lst
    End Function

    Sub GravaEnderecoIP(ByVal PKIP As Integer, ByVal IDEscola As Integer, ByVal ParteI_II_III As String, ByVal Inicio As Integer, ByVal Fim As Integer)
        ' The record is addressed by PKIP, so Save writes the school, prefix, span and flag under
        ' that key.
        Dim db As New GamaIP(PKIP)
        db.Fk_Escola = IDEscola
        db.IPParte_I_Ii_Iii = ParteI_II_III
        db.IPParte_Iv_Inicio = Inicio
        db.IPParte_Iv_Fim = Fim
        ' Ranges saved through this method are always stored as not fixed.
        db.IPFixo = False
        db.Save()
    End Sub

    Sub ApagaEnderecoIP(ByVal PK As Integer)
        GamaIP.Delete(PK)
    End Sub

    Function VerificaIPDentroDaGamaPrevista(ByVal IDEscola As Integer, ByVal EnderecoIP As String) As Boolean
        VerificaIPDentroDaGamaPrevista = False
        Dim Partes As String() = If(EnderecoIP, "").Trim().Split("."c)
        ' Nothing, empty text, IPv6 or any address without exactly four dot-separated parts gives
        ' False.
        If Partes.Length <> 4 Then Exit Function
        Dim Octetos(3) As Integer
        For p As Integer = 0 To 3
            ' Integer.TryParse also accepts surrounding spaces and a leading sign, so "+10" or
            ' "010" is read as 10.
            If Not Integer.TryParse(Partes(p), Octetos(p)) OrElse Octetos(p) < 0 OrElse Octetos(p) > 255 Then Exit Function
        Next
        Dim Lista As List(Of DTOGamaIP) = DaListaGamasIP(IDEscola)
        For Each GAMA As DTOGamaIP In Lista
            If Not PrefixoCorresponde(Convert.ToString(GAMA.Endereco_ParteI_II_III), Octetos) Then Continue For
            Dim De As Integer = GAMA.Endereco_De
            Dim Ate As Integer = GAMA.Endereco_Ate
            ' A range with De greater than Ate can never match.
            If Octetos(3) >= De AndAlso Octetos(3) <= Ate Then
                VerificaIPDentroDaGamaPrevista = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Compares numerically, so a stored "010.1.2" matches octets 10, 1 and 2.
    ''' </summary>
    Private Function PrefixoCorresponde(ByVal Prefixo As String, ByVal Octetos As Integer()) As Boolean
        If Prefixo Is Nothing Then Return False
        ' The trailing dot is trimmed, so "10.1.2." and "10.1.2" both give three parts.
        Dim Partes As String() = Prefixo.Trim().TrimEnd("."c).Split("."c)
        ' An empty prefix splits into one part and is rejected here.
        If Partes.Length <> 3 Then Return False
        For p As Integer = 0 To 2
            Dim Valor As Integer
            If Not Integer.TryParse(Partes(p), Valor) OrElse Valor <> Octetos(p) Then Return False
        Next
        Return True
    End Function

End Class

End Namespace
