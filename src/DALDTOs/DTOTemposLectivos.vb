' Holds one lesson period of a school year as plain values: its own key, the key of the year, the
' period number, and the start and end times as text. The five-argument constructor sets every
' field directly. The properties then read and write with no validation, so the 1-to-8 range in
' the Tempo summary and a start before the end are left to callers.
Namespace DALDTOs
Public Class DTOTemposLectivos

    Private _PK_AnoLectivoTempoLectivo As Integer
    ''' <summary>
    ''' Chave da tabela dtoTemposLectivos
    ''' </summary>
    Public Property PK_AnoLectivoTempoLectivo() As Integer
        Get
            Return _PK_AnoLectivoTempoLectivo
        End Get
        Set(ByVal Value As Integer)
            _PK_AnoLectivoTempoLectivo = Value
        End Set
    End Property

    Private _FK_AnoLectivo As Integer
    ''' <summary>
    ''' Chave da tabela dtoAnoLectivo 
    ''' </summary>
    Public Property FK_AnoLectivo() As Integer
        Get
            Return _FK_AnoLectivo
        End Get
        Set(ByVal Value As Integer)
            _FK_AnoLectivo = Value
        End Set
    End Property


    Private _Tempo As Integer
    ''' <summary>
    ''' Tempo Lectivo;= 1 até 8
    ''' </summary>
    Public Property Tempo() As Integer
        Get
            Return _Tempo
        End Get
        Set(ByVal Value As Integer)
            _Tempo = Value
        End Set
    End Property
    ''' <summary>
    ''' Times are kept as text, so comparing them as strings orders correctly only when both use the
    ''' same zero-padded form: "09:00" sorts before "10:00", but "9:00" sorts after it.
    ''' </summary>
    Private _HoraInicio As String
    ''' <summary>
    '''Hora Inicio do Tempo Lectivo
    ''' </summary>
    Public Property HoraInicio() As String
        Get
            Return _HoraInicio
        End Get
        Set(ByVal Value As String)
            _HoraInicio = Value
        End Set
    End Property
    Private _HoraTermo As String
    ''' <summary>
    ''' Hora Termo do Tempo Lectivo
    ''' </summary>
    Public Property HoraTermo() As String
        Get
            Return _HoraTermo
        End Get
        Set(ByVal Value As String)
            _HoraTermo = Value
        End Set
    End Property

    ''' <summary>
    ''' Parameters follow the property order one to one.
    ''' </summary>
    Public Sub New(ByVal PKAnoLectivoTempoLectivo As Integer, ByVal FKAnoLectivo As Integer, ByVal TempoLectivo As Integer, ByVal InicioTempo As String, ByVal TermoTempo As String)

        _PK_AnoLectivoTempoLectivo = PKAnoLectivoTempoLectivo
        _FK_AnoLectivo = FKAnoLectivo
        _Tempo = TempoLectivo
        _HoraInicio = InicioTempo
        _HoraTermo = TermoTempo


    End Sub

End Class
End Namespace
