' Holds one earlier summary: its key, a professor key, one date string, the summary text and a
' second summary text, all set by the constructor.
Namespace DALDTOs
Public Class DTOsumariosAnteriores
    Public Sub New(PKProfessorSumario As Integer, FKProfessor As Integer, DataSumarioEGravacao As String, DescricaoSumario As String, SumarioAulasConjuntas As String)
        Me.Pk_ProfessorSumario = PKProfessorSumario
        Me.FK_Professor = FKProfessor
        Me.Datas = DataSumarioEGravacao
        Me.Sumario = DescricaoSumario
        Me.Sumario_AulasConjuntas = SumarioAulasConjuntas
    End Sub
    Public Property Pk_ProfessorSumario As Integer
    ''' <summary>
    ''' One String, so any dates it combines are neither parsed nor separated here.
    ''' </summary>
    Public Property Datas As String
    Public Property Sumario As String
    Public Property FK_Professor As Integer
    Public Property Sumario_AulasConjuntas As String


End Class
End Namespace
