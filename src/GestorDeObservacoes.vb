' Keeps a list of observations for printed documents as one serialized model under a fixed key.
' Each read deserializes the whole list again, and a save replaces the whole list.
Imports InovarServices
Imports InovarRecorrenteDAL.DAL

Public Class GestorDeObservacoes

    ''' <summary>
    ''' The key is shared by every read and by the write, so they all use the same stored list.
    ''' </summary>
    Private Const IDObserv As String = "OBSERVACOES_PARA_IMPRESSOS"

    Function GetObservacoes() As List(Of Observacoes)
        Dim model As List(Of Observacoes)

        model = NewModelPersistence.DeSerializeModel(Of List(Of Observacoes))(IDObserv)


        ' When nothing has been stored yet, callers get an empty list instead of Nothing.
        If model Is Nothing Then
            Return New List(Of Observacoes)
        Else
            Return model
        End If

    End Function

    Function GetObservacoesDisponiveis() As List(Of Observacoes)
        Dim model As List(Of Observacoes)

        model = NewModelPersistence.DeSerializeModel(Of List(Of Observacoes))(IDObserv)

        If model Is Nothing Then
            Return New List(Of Observacoes)
        Else
            ' Only observations marked Ativa are offered as available.
            Return model.FindAll(Function(x) x.Ativa)
        End If

    End Function

    Function GetDescricaoObservacao(id As String) As String
        Dim model As List(Of Observacoes)

        model = NewModelPersistence.DeSerializeModel(Of List(Of Observacoes))(IDObserv)


        If model Is Nothing Then
            Return ""
        Else
            ' The observation is matched by GuidID, and an unknown id gives the same empty result
            ' as an empty store.
            Dim obs As Observacoes = model.Find(Function(x) x.GuidID = id)
            If obs Is Nothing Then Return ""
            Return obs.Descricao
        End If

    End Function

    Sub SaveObservacoes(lista As List(Of Observacoes))
        ' Whatever list is passed becomes the entire stored set, so any entry left out of it is
        ' dropped.
        NewModelPersistence.SerializeModel(lista, IDObserv)
    End Sub

#Region "Classes Auxiliares para Serialização"

    Public Class Observacoes
        Public Property GuidID As String
        Public Property Designacao As String
        Public Property Descricao As String
        Public Property Ativa As Boolean

    End Class
#End Region


End Class
