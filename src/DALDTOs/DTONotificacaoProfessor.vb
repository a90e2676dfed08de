' Groups a list of DTONotificacoes under two professor keys, a date and a Tipo string; the
' constructor sets all five fields, and the properties expose them without checks.
Namespace DALDTOs
    Public Class DTONotificacaoProfessor

        Private _Fk_ProfessorPro As Integer
        Private _Fk_ProfessorAlunos As Integer
        Private _Data As Date
        Private _Tipo As String
        Private _Notificacoes As List(Of DTONotificacoes)

        Public Property Fk_ProfessorPro() As Integer
            Get
                Return _Fk_ProfessorPro
            End Get
            Set(ByVal value As Integer)
                _Fk_ProfessorPro = value
            End Set
        End Property
        Public Property Fk_ProfessorAlunos() As Integer
            Get
                Return _Fk_ProfessorAlunos
            End Get
            Set(ByVal value As Integer)
                _Fk_ProfessorAlunos = value
            End Set
        End Property

        Public Property Data() As Date
            Get
                Return _Data
            End Get
            Set(ByVal value As Date)
                _Data = value
            End Set
        End Property

        Public Property Tipo() As String
            Get
                Return _Tipo
            End Get
            Set(ByVal value As String)
                _Tipo = value
            End Set
        End Property

        Public Property Notificacoes() As List(Of DTONotificacoes)
            Get
                Return _Notificacoes
            End Get
            Set(ByVal value As List(Of DTONotificacoes))
                _Notificacoes = value
            End Set
        End Property

        ''' <summary>
        ''' idProfessorAlunos comes first here, while the field declarations put Fk_ProfessorPro
        ''' first; both are Integer, so swapped arguments compile silently.
        ''' </summary>
        Sub New(ByVal idProfessorAlunos As Integer, ByVal idProfessorPro As Integer, ByVal dataNotificacao As DateTime, ByVal tipoNotificacao As String, ByVal listaNotificacoes As List(Of DTONotificacoes))
            _Fk_ProfessorAlunos = idProfessorAlunos
            _Fk_ProfessorPro = idProfessorPro
            ' A DateTime argument fits the Date field because Date is the VB keyword for
            ' System.DateTime, so any time of day passed in is kept.
            _Data = dataNotificacao
            _Tipo = tipoNotificacao
            ' The list reference is stored as given, not copied, so the caller and this object
            ' share the same list.
            _Notificacoes = listaNotificacoes
        End Sub

    End Class
End Namespace
