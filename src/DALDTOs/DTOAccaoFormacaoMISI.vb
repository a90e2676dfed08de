' Holds one DTOAccaoFormacaoMISI record as public auto-properties set by a constructor that takes
' all ten values. Declaring that constructor removes the parameterless one, so callers must supply
' every field.
Namespace DALDTOs

Public Class DTOAccaoFormacaoMISI

    'Propriedades
    Public Property PK_AccaoFormacaoMISI As Integer
    Public Property Tipo_Accao As String
    Public Property Descricao_TipoAccao As String
    ''' <summary>
    ''' Start and end dates are plain strings, so nothing here parses, checks or orders them as
    ''' dates.
    ''' </summary>
    Public Property Data_Inicio As String
    Public Property Data_Fim As String
    Public Property Designacao_Accao As String
    Public Property Entidade_Accao As String
    Public Property Duracao_Accao As Integer
    Public Property Objectivos_Accao As String
    Public Property Accao_Realizada As Boolean

    'Constructor
    Public Sub New(ByVal PKAccaoFormacaoMISI As Integer, ByVal TipoAccao As String, ByVal DescricaoTipoAccao As String,
                   ByVal DataInicio As String, ByVal DataFim As String, ByVal DesignacaoAccao As String, _
                   ByVal EntidadeAccao As String, ByVal DuracaoAccao As Integer, ByVal ObjectivosAccao As String,
                   ByVal AccaoRealizada As Boolean)

        ' Each line writes the implicit backing field VB creates for the matching auto-property,
        ' which has the same effect as setting the property.
        _PK_AccaoFormacaoMISI = PKAccaoFormacaoMISI
        _Tipo_Accao = TipoAccao
        _Descricao_TipoAccao = DescricaoTipoAccao
        _Data_Inicio = DataInicio
        _Data_Fim = DataFim
        _Designacao_Accao = DesignacaoAccao
        _Entidade_Accao = EntidadeAccao
        _Duracao_Accao = DuracaoAccao
        _Objectivos_Accao = ObjectivosAccao
        _Accao_Realizada = AccaoRealizada

    End Sub


End Class
End Namespace
