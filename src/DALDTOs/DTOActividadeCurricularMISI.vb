' Carries one DTOActividadeCurricularMISI record with its key, start and end dates as strings, a
' designation and objectives, all set by a five-argument constructor.
Namespace DALDTOs

Public Class DTOActividadeCurricularMISI

    'Propriedades
    Public Property PK_ActividadeCurricularMISI As Integer
    Public Property Data_Inicio As String
    Public Property Data_Fim As String
    Public Property Designacao_Actividade As String
    Public Property Objectivos_Actividade As String

    'Constructor
    Public Sub New(ByVal PKActividadeCurricularMISI As Integer, ByVal DataInicio As string, ByVal DataFim As string, ByVal DesignacaoActividade As String,
                   ByVal ObjectivosActividade As String)

        ' The key is set through the property while the other values go to backing fields; for
        ' auto-properties both paths store the same value.
        Me.PK_ActividadeCurricularMISI = PKActividadeCurricularMISI

        _Data_Inicio = DataInicio
        _Data_Fim = DataFim
        _Designacao_Actividade = DesignacaoActividade
        _Objectivos_Actividade = ObjectivosActividade


    End Sub


End Class
End Namespace
