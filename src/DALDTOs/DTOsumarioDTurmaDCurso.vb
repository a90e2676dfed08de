' Holds one summary text with its date, professor key, class key, a string summary type and the
' school year, all in auto-implemented properties.
Namespace DALDTOs
Public Class DTOsumarioDTurmaDCurso

    Public Property PK_SumarioDTurmaDCurso As Integer
    Public Property FK_Professor As Integer
    Public Property FK_Turma As Integer
    Public Property TipoSumario As String
    Public Property AnoLectivo As Integer
    Public Property DataSumario As DateTime
    Public Property Sumario As String

    ''' <summary>
    ''' Parameter order (key, date, text, then the other keys) differs from property order, so call
    ''' sites must follow the parameters.
    ''' </summary>
    Public Sub New(PKSumarioDTurmaDCurso As Integer, Data As DateTime, Texto As String, FKProfessor As Integer, FKTurma As Integer, TipoDeSumario As String, AnoLect As Integer)
        Me.PK_SumarioDTurmaDCurso = PKSumarioDTurmaDCurso
        Me.FK_Professor = FKProfessor
        Me.FK_Turma = FKTurma
        Me.TipoSumario = TipoDeSumario
        Me.AnoLectivo = AnoLect
        Me.DataSumario = Data
        Me.Sumario = Texto
    End Sub
End Class
End Namespace
