' Holds one notification: its key, two professor keys, a date, a separate Hora string, a Tipo, an
' Assunto, an Anexos flag and the message text. The nine-argument constructor sets every field,
' and each property reads or replaces one field without validation.
Namespace DALDTOs
    Public Class DTONotificacoes

        Private _Pk_Notificacao As Integer
        Private _Fk_ProfessorAlunos As Integer
        Private _Fk_ProfessorPro As Integer
        Private _Data As Date
        Private _Tipo As String
        Private _Assunto As String
        Private _Anexos As Boolean
        Private _Notificacao As String
        Private _Hora As String

        ''' <summary>
        ''' Pk_ProfessorPro reads and writes _Fk_ProfessorPro, so it returns the same value the
        ''' constructor received as idProfessorPro.
        ''' </summary>
        Public Property Pk_ProfessorPro() As Integer
            Get
                Return _Fk_ProfessorPro
            End Get
            Set(ByVal value As Integer)
                _Fk_ProfessorPro = value
            End Set
        End Property
        ''' <summary>
        ''' Hora is kept as a String separate from Data, so the time is not validated and does not
        ''' have to match the time part of Data.
        ''' </summary>
        Public Property Hora() As String
            Get
                Return _Hora
            End Get
            Set(ByVal value As String)
                _Hora = value
            End Set
        End Property
        Public Property Pk_Notificacao() As Integer
            Get
                Return _Pk_Notificacao
            End Get
            Set(ByVal value As Integer)
                _Pk_Notificacao = value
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

        Public Property Assunto() As String
            Get
                Return _Assunto
            End Get
            Set(ByVal value As String)
                _Assunto = value
            End Set
        End Property


        Public Property Anexos() As Boolean
            Get
                Return _Anexos
            End Get
            Set(ByVal value As Boolean)
                _Anexos = value
            End Set
        End Property

        Public Property Notificacao() As String
            Get
                Return _Notificacao
            End Get
            Set(ByVal value As String)
                _Notificacao = value
            End Set
        End Property

        ''' <summary>
        ''' Parameter order differs from field order: temAnexos comes before assuntoNotificacao,
        ''' which is followed by textoNotificacao and horaNotificacao; these three trailing Strings
        ''' can be swapped without a compile error.
        ''' </summary>
        Sub New(ByVal idNotificacao As Integer, ByVal idProfessorAlunos As Integer, ByVal idProfessorPro As Integer, ByVal dataNotificacao As DateTime, ByVal tipoNotificacao As String, ByVal temAnexos As Boolean, ByVal assuntoNotificacao As String, ByVal textoNotificacao As String, ByVal horaNotificacao As String)
            _Pk_Notificacao = idNotificacao
            _Fk_ProfessorAlunos = idProfessorAlunos
            _Fk_ProfessorPro = idProfessorPro
            ' dataNotificacao is a DateTime, which is the same type as Date in VB, so the whole
            ' value, time included, is stored.
            _Data = dataNotificacao
            _Tipo = tipoNotificacao
            _Assunto = assuntoNotificacao
            _Anexos = temAnexos
            _Notificacao = textoNotificacao
            _Hora = horaNotificacao
        End Sub

    End Class
End Namespace
