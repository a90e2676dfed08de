' Holds one disciplinary motive as a key, a Codigo string and a Designacao string; the only
' constructor sets all three, and the properties get or set them without checks.
Namespace DALDTOs
    Public Class DTOMotivoDisciplinar

        'PK
        Private _PK_MotivoDisciplinar As Integer

        'CSU
        Private _Codigo As String

        'Desginação
        Private _Designacao As String


        Public Property PK_MotivoDisciplinar() As Integer
            Get
                Return _PK_MotivoDisciplinar
            End Get
            Set(ByVal value As Integer)
                _PK_MotivoDisciplinar = value
            End Set
        End Property

        Public Property Codigo() As String
            Get
                Return _Codigo
            End Get
            Set(ByVal value As String)
                _Codigo = value
            End Set
        End Property

        Public Property Designacao() As String
            Get
                Return _Designacao
            End Get
            Set(ByVal value As String)
                _Designacao = value
            End Set
        End Property

        ''' <summary>
        ''' All three values are required, since declaring this constructor leaves the class with no
        ''' parameterless one; Nothing strings are stored as given.
        ''' </summary>
        Sub New(ByVal PKMotivoDisciplinar As Integer, ByVal CodigoMotivo As String, ByVal DesignacaoMotivo As String)

            _PK_MotivoDisciplinar = PKMotivoDisciplinar
            _Codigo = CodigoMotivo
            _Designacao = DesignacaoMotivo
        End Sub
    End Class
End Namespace
