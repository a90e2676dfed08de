' Holds, for one key, three pairs of free-text values: a difficulties text and a strategy text for
' each of the first, second and third periods. The seven-argument constructor assigns through the
' property setters, which only store the value, so reading back returns exactly what was passed,
' including Nothing. The periods are separate named properties, not an indexed collection, so code
' that chooses a period at run time must branch to the matching pair.
Namespace DALDTOs
Public Class DTOsinteses

    Public Sub New(ByVal PKProfessorSintese As Integer, ByVal DificuldadesPeriodo1 As String, ByVal EstrategiaPeriodo1 As String, ByVal DificuldadesPeriodo2 As String, ByVal EstrategiaPeriodo2 As String, ByVal DificuldadesPeriodo3 As String, ByVal EstrategiaPeriodo3 As String)

        Me.PK_ProfessorSintese = PKProfessorSintese
        Me.Dificuldades1Periodo = DificuldadesPeriodo1
        Me.Estrategia1Periodo = EstrategiaPeriodo1
        Me.Dificuldades2Periodo = DificuldadesPeriodo2
        Me.Estrategia2Periodo = EstrategiaPeriodo2
        Me.Dificuldades3Periodo = DificuldadesPeriodo3
        Me.Estrategia3Periodo = EstrategiaPeriodo3


    End Sub
    Private _PK_ProfessorSintese As Integer
    Public Property PK_ProfessorSintese() As Integer
        Get
            Return _PK_ProfessorSintese
        End Get
        Set(ByVal Value As Integer)
            _PK_ProfessorSintese = Value
        End Set
    End Property

    ''' <summary>
    '''dificuldades dos alunos no 1º periodo
    ''' </summary>
    Private _Dificuldades1Periodo As String
    ''' <summary>
    ''' Each period's pair is independent: setting one period's text leaves the other two periods
    ''' untouched, so a single period can be updated on its own.
    ''' </summary>
    Public Property Dificuldades1Periodo() As String
        Get
            Return _Dificuldades1Periodo
        End Get
        Set(ByVal Value As String)
            _Dificuldades1Periodo = Value
        End Set
    End Property

    ''' <summary>
    ''' estratégias de recuperação no 1º periodo
    ''' </summary>
    Private _Estrategia1Periodo As String
    ''' <summary>
    ''' Paired with Dificuldades1Periodo only by its name; nothing keeps them set together, so one
    ''' may hold text while the other is Nothing.
    ''' </summary>
    Public Property Estrategia1Periodo() As String
        Get
            Return _Estrategia1Periodo
        End Get
        Set(ByVal Value As String)
            _Estrategia1Periodo = Value
        End Set
    End Property
    

    ''' <summary>
    ''' dificuldades dos alunos no 2º periodo
    ''' </summary>
    Private _Dificuldades2Periodo As String
    Public Property Dificuldades2Periodo() As String
        Get
            Return _Dificuldades2Periodo
        End Get
        Set(ByVal Value As String)
            _Dificuldades2Periodo = Value
        End Set
    End Property
    
    ''' <summary>
    '''estratégias de recuperação no 2º periodo
    ''' </summary>
    Private _Estrategia2Periodo As String
    Public Property Estrategia2Periodo() As String
        Get
            Return _Estrategia2Periodo
        End Get
        Set(ByVal Value As String)
            _Estrategia2Periodo = Value
        End Set
    End Property
    ''' <summary>
    ''' dificuldades dos alunos no 3º periodo
    ''' </summary>
    Private _Dificuldades3Periodo As String
    Public Property Dificuldades3Periodo() As String
        Get
            Return _Dificuldades3Periodo
        End Get
        Set(ByVal Value As String)
            _Dificuldades3Periodo = Value
        End Set
    End Property
    ''' <summary>
    ''' estratégias de recuperação no 3º periodo
    ''' </summary>
    Private _Estrategia3Periodo As String
    ''' <summary>
    ''' Last of the six text properties. A fourth period would need another pair of properties and
    ''' two more constructor parameters, because nothing here is indexed.
    ''' </summary>
    Public Property Estrategia3Periodo() As String
        Get
            Return _Estrategia3Periodo
        End Get
        Set(ByVal Value As String)
            _Estrategia3Periodo = Value
        End Set
    End Property


End Class
End Namespace
