' Holds a user type as a key, an integer type code and a name. The constructor assigns through the
' property setters, which here only store the value, so it behaves the same as assigning the
' fields.
Namespace DALDTOs
Public Class DTOTipoUtilizador

    Public Sub New(ByVal PKTipoUtilizador As Integer, ByVal TipoUtil As Integer, ByVal Nome As String)
        Me.PK_TipoUtilizador = PKTipoUtilizador
        Me.Tipo = TipoUtil
        Me.Descricao = Nome

    End Sub

    Private _PK_TipoUtilizador As Integer
    Public Property PK_TipoUtilizador() As Integer
        Get
            Return _PK_TipoUtilizador
        End Get
        Set(ByVal Value As Integer)
            _PK_TipoUtilizador = Value
        End Set
    End Property


    ''' <summary>
    ''' A separate integer from PK_TipoUtilizador; the class does not keep the two equal or related.
    ''' </summary>
    Private _Tipo As Integer
    Public Property Tipo() As Integer
        Get
            Return _Tipo
        End Get
        Set(ByVal Value As Integer)
            _Tipo = Value
        End Set
    End Property


    Private _Descricao As String
    Public Property Descricao() As String
        Get
            Return _Descricao
        End Get
        Set(ByVal Value As String)
            _Descricao = Value
        End Set
    End Property
End Class
End Namespace
