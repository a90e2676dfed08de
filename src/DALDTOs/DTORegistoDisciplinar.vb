' Carries one row of the disciplinary register as a mutable set of values: its own key, integer
' keys for school, student, class, enrolment, reason and penalty, the occurrence date, and free
' text. The thirteen-argument constructor fills every backing field in one step. Each property
' then reads or replaces its field with no checks, so a key of zero or a Nothing string is stored
' as given.
Namespace DALDTOs
Public Class DTORegistoDisciplinar

    Private _PK_RegistoDisciplinar As Integer
    Public Property PK_RegistoDisciplinar() As Integer
        Get
            Return _PK_RegistoDisciplinar
        End Get
        Set(ByVal Value As Integer)
            _PK_RegistoDisciplinar = Value
        End Set
    End Property


    Private _FK_Escola As Integer
    Public Property FK_Escola() As Integer
        Get
            Return _FK_Escola
        End Get
        Set(ByVal Value As Integer)
            _FK_Escola = Value
        End Set
    End Property


    Private _FK_Aluno As Integer
    Public Property FK_Aluno() As Integer
        Get
            Return _FK_Aluno
        End Get
        Set(ByVal Value As Integer)
            _FK_Aluno = Value
        End Set
    End Property


    Private _FK_Turma As Integer
    Public Property FK_Turma() As Integer
        Get
            Return _FK_Turma
        End Get
        Set(ByVal Value As Integer)
            _FK_Turma = Value
        End Set
    End Property


    Private _FK_Matricula As Integer
    Public Property FK_Matricula() As Integer
        Get
            Return _FK_Matricula
        End Get
        Set(ByVal Value As Integer)
            _FK_Matricula = Value
        End Set
    End Property


    ''' <summary>
    ''' Held as a DateTime, unlike DataPena, so it can never be Nothing; passing Nothing for this
    ''' constructor argument stores DateTime.MinValue.
    ''' </summary>
    Private _DataOcorrencia As DateTime
    Public Property DataOcorrencia() As DateTime
        Get
            Return _DataOcorrencia
        End Get
        Set(ByVal Value As DateTime)
            _DataOcorrencia = Value
        End Set
    End Property


    Private _FK_MotivoDisciplinar As Integer
    Public Property FK_MotivoDisciplinar() As Integer
        Get
            Return _FK_MotivoDisciplinar
        End Get
        Set(ByVal Value As Integer)
            _FK_MotivoDisciplinar = Value
        End Set
    End Property


    ''' <summary>
    ''' Kept beside FK_MotivoDisciplinar, but nothing links the two, so a caller that changes the
    ''' reason key must also update this text.
    ''' </summary>
    Private _DescricaoMotivo As String
    Public Property DescricaoMotivo() As String
        Get
            Return _DescricaoMotivo
        End Get
        Set(ByVal Value As String)
            _DescricaoMotivo = Value
        End Set
    End Property


    ''' <summary>
    ''' A String rather than a number, so leading zeros or separators in the process number are kept
    ''' exactly as given.
    ''' </summary>
    Private _NumProcessoDisciplinar As String
    Public Property NumProcessoDisciplinar() As String
        Get
            Return _NumProcessoDisciplinar
        End Get
        Set(ByVal Value As String)
            _NumProcessoDisciplinar = Value
        End Set
    End Property


    Private _FK_PenaDisciplinar As Integer
    Public Property FK_PenaDisciplinar() As Integer
        Get
            Return _FK_PenaDisciplinar
        End Get
        Set(ByVal Value As Integer)
            _FK_PenaDisciplinar = Value
        End Set
    End Property

    Private _DescricaoPena As String
    Public Property DescricaoPena() As String
        Get
            Return _DescricaoPena
        End Get
        Set(ByVal Value As String)
            _DescricaoPena = Value
        End Set
    End Property


    ''' <summary>
    ''' The penalty date is a String with no parsing or format check, unlike DataOcorrencia, so
    ''' converting it to a date or checking it is left to the caller.
    ''' </summary>
    Private _DataPena As String
    Public Property DataPena() As String
        Get
            Return _DataPena
        End Get
        Set(ByVal Value As String)
            _DataPena = Value
        End Set
    End Property

    Private _Observacoes As String
    Public Property Observacoes() As String
        Get
            Return _Observacoes
        End Get
        Set(ByVal Value As String)
            _Observacoes = Value
        End Set
    End Property


    ''' <summary>
    ''' Arguments map to fields strictly by position. Many neighbouring parameters share a type (the
    ''' integer keys, the strings), so swapping two at a call site still compiles and quietly stores
    ''' the values in the wrong fields. It writes the backing fields directly, which gives the same
    ''' result as the setters because they only store the value.
    ''' </summary>
    Public Sub New(ByVal PKRegistoDisciplinar As Integer, ByVal FKEscola As Integer, ByVal FKAluno As Integer, ByVal FKTurma As Integer,
                   ByVal FKMatricula As Integer, ByVal Ocorrencia As DateTime, ByVal FKMotivoDisciplinar As Integer, ByVal Motivo As String,
                   ByVal ProcessoDisciplinar As String, ByVal FKPenaDisciplinar As Integer, ByVal Pena As String, ByVal DataPenaDisciplinar As String, ByVal Obs As String)

        _PK_RegistoDisciplinar = PKRegistoDisciplinar
        _FK_Escola = FKEscola

        _FK_Aluno = FKAluno

        _FK_Turma = FKTurma

        _FK_Matricula = FKMatricula

        _DataOcorrencia = Ocorrencia

        _FK_MotivoDisciplinar = FKMotivoDisciplinar

        _DescricaoMotivo = Motivo

        _NumProcessoDisciplinar = ProcessoDisciplinar

        _FK_PenaDisciplinar = FKPenaDisciplinar
        _DescricaoPena = Pena
        _DataPena = DataPenaDisciplinar
        _Observacoes = Obs

    End Sub


End Class
End Namespace
