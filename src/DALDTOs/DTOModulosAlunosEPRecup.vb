' Describes one module tied to a PK_ProvaRecuperacao record: that key, the FK_LinhaMatriculaModulo
' line key, the module key, the module's code, year and name, and the flags Modulo_JaLeccionado
' and Modulo_JaComNotas. The constructor assigns all eight values, and the properties then read or
' replace them without checks.
Namespace DALDTOs
    Public Class DTOModulosAlunosEPRecup

        Private _PK_ProvaRecuperacao As Integer
        Private _FK_LinhaMatriculaModulo As Integer
        Private _FK_Modulo As Integer
        Private _Codigo_Modulo As String
        ''' <summary>
        ''' Ano_Modulo is a String, not an Integer, so no numeric check applies and comparisons on
        ''' it are textual: "10" sorts before "9".
        ''' </summary>
        Private _Ano_Modulo As String
        Private _Nome_Modulo As String
        ''' <summary>
        ''' Both flags default to False as Booleans but are always set by the constructor; neither
        ''' is derived from the other, so a module can be marked JaComNotas while JaLeccionado is
        ''' False.
        ''' </summary>
        Private _Modulo_JaLeccionado As Boolean
        Private _Modulo_JaComNotas As Boolean


        Public Property PK_ProvaRecuperacao() As Integer
            Get
                Return _PK_ProvaRecuperacao
            End Get
            Set(ByVal value As Integer)
                _PK_ProvaRecuperacao = value
            End Set
        End Property

        Public Property FK_LinhaMatriculaModulo() As Integer
            Get
                Return _FK_LinhaMatriculaModulo
            End Get
            Set(ByVal value As Integer)
                _FK_LinhaMatriculaModulo = value
            End Set
        End Property

        Public Property FK_Modulo() As Integer
            Get
                Return _FK_Modulo
            End Get
            Set(ByVal value As Integer)
                _FK_Modulo = value
            End Set
        End Property

        Public Property Codigo_Modulo() As String
            Get
                Return _Codigo_Modulo
            End Get
            Set(ByVal value As String)
                _Codigo_Modulo = value
            End Set
        End Property

        Public Property Ano_Modulo() As String
            Get
                Return _Ano_Modulo
            End Get
            Set(ByVal value As String)
                _Ano_Modulo = value
            End Set
        End Property

        Public Property Nome_Modulo() As String
            Get
                Return _Nome_Modulo
            End Get
            Set(ByVal value As String)
                _Nome_Modulo = value
            End Set
        End Property

        Public Property Modulo_JaLeccionado() As Boolean
            Get
                Return _Modulo_JaLeccionado
            End Get
            Set(ByVal value As Boolean)
                _Modulo_JaLeccionado = value
            End Set
        End Property

        Public Property Modulo_JaComNotas() As Boolean
            Get
                Return _Modulo_JaComNotas
            End Get
            Set(ByVal value As Boolean)
                _Modulo_JaComNotas = value
            End Set
        End Property

        ''' <summary>
        ''' Three Integer keys come first, then three Strings, then two Booleans; swapped arguments
        ''' of the same type still compile, so a reversed CodigoModulo and NomeModulo would go
        ''' unnoticed here.
        ''' </summary>
        Sub New(ByVal PKProvaRecuperacao As Integer, ByVal FKLinhaMatriculaModulo As Integer, ByVal FKModulo As Integer, ByVal CodigoModulo As String, ByVal AnoModulo As String, ByVal NomeModulo As String, ByVal ModuloJaLeccionado As Boolean, ByVal ModuloJaComNotas As Boolean)
            _PK_ProvaRecuperacao = PKProvaRecuperacao
            _FK_LinhaMatriculaModulo = FKLinhaMatriculaModulo
            _FK_Modulo = FKModulo
            _Codigo_Modulo = CodigoModulo
            _Ano_Modulo = AnoModulo
            _Nome_Modulo = NomeModulo
            _Modulo_JaLeccionado = ModuloJaLeccionado
            _Modulo_JaComNotas = ModuloJaComNotas
        End Sub
    End Class
End Namespace
