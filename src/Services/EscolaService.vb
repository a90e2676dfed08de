' Turns school identifiers into one another (codes, primary keys, names and Fk_Dre) by querying
' the Cae, EscolasMISI and EscolasPrivadoMISI tables through a fluent query builder. Each lookup
' runs one single-column query and reads the first cell of the first result table with FirstCell,
' passing its own fallback value. DaNomeEscola instead loads an Escola and decides which of the
' two MISI tables its key refers to.
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data

Namespace Services
Public Class EscolaService
    Public Function LerEscola(PKEscola As Integer) As Escola
        Return New Escola(PKEscola)
    End Function
    Public Function DaIDREPeloCae(IDCae As Integer) As Integer

        Return DB.Select(Cae.Columns.Fk_Dre).From(Cae.Schema).Where(Cae.Columns.Pk_Cae).IsEqualTo(IDCae).ExecuteDataSet.Tables(0).FirstCell(Of Integer)(0)
    End Function
    Public Function DaNomeEscolaMISI(Codigo As Integer) As String

        Return DB.Select(EscolasMISI.Columns.Nome).From(EscolasMISI.Schema).Where(EscolasMISI.Columns.Cod_Escola).IsEqualTo(Codigo).ExecuteDataSet.Tables(0).FirstCell(Of String)("")
    End Function

    Public Function DaIDEscolaMISI(Codigo As Integer) As Integer

        Return DB.Select(EscolasMISI.Columns.Pk_EscolaMISI).From(EscolasMISI.Schema).Where(EscolasMISI.Columns.Cod_Escola).IsEqualTo(Codigo).ExecuteDataSet.Tables(0).FirstCell(Of Integer)(0)
    End Function

    Public Function DaCodigoEscolaMISI(IDEscola As Integer) As Integer
        Return DB.Select(EscolasMISI.Columns.Cod_Escola).From(EscolasMISI.Schema).Where(EscolasMISI.Columns.Pk_EscolaMISI).IsEqualTo(IDEscola).ExecuteDataSet.Tables(0).FirstCell(Of Integer)(0)
    End Function
    Public Function DaNomeEscolaPrivadaMISI(Codigo As String) As String

        ' Matches Codigo with Like rather than IsEqualTo, unlike the public-school lookups. The
        ' fallback here is the string "0", not the empty string used by DaNomeEscolaMISI.
        Return DB.Select(EscolasPrivadoMISI.Columns.Designacao).From(EscolasPrivadoMISI.Schema).Where(EscolasPrivadoMISI.Columns.Codigo).Like(Codigo).ExecuteDataSet.Tables(0).FirstCell(Of String)("0")
    End Function
    Public Function DaIDEscolaPrivadaMISI(Codigo As String) As Integer

        Return DB.Select(EscolasPrivadoMISI.Columns.Pk_EscolasPrivadoMISI).From(EscolasPrivadoMISI.Schema).Where(EscolasPrivadoMISI.Columns.Codigo).Like(Codigo).ExecuteDataSet.Tables(0).FirstCell(Of Integer)(0)
    End Function
    Public Function DaCodigoEscolaPrivadaMISI(IDEscolaMisi As Integer) As String
        ' The fallback is the seven-character string "0000000".
        Return DB.Select(EscolasPrivadoMISI.Columns.Codigo).From(EscolasPrivadoMISI.Schema).Where(EscolasPrivadoMISI.Columns.Pk_EscolasPrivadoMISI).IsEqualTo(IDEscolaMisi).ExecuteDataSet.Tables(0).FirstCell(Of String)("0000000")
    End Function
    ''' <summary>
    ''' An unset Fk_EscolaMISI gives "". An unset or False EscolaPrivada flag reads Nome from
    ''' EscolasMISI, and only True reads Designacao from EscolasPrivadoMISI. The same Fk_EscolaMISI
    ''' value serves as the key into either table.
    ''' </summary>
    Public Function DaNomeEscola(IDEscola As Integer) As String
        Dim esc As New Escola(IDEscola)
        If Not esc.Fk_EscolaMISIHasValue Then
            Return ""
        Else
            If Not esc.EscolaPrivadaHasValue Then
                Return (New EscolasMISI(esc.Fk_EscolaMISI)).Nome
            Else
                If esc.EscolaPrivada Then
                    Return (New EscolasPrivadoMISI(esc.Fk_EscolaMISI)).Designacao
                Else
                    Return (New EscolasMISI(esc.Fk_EscolaMISI)).Nome
                End If
            End If

        End If
    End Function
End Class
End Namespace
