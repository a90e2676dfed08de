' Carries one DTOActasEquipaPedagogica record filled by an eight-argument constructor. Data and
' Hora are stored as strings, and Presidente and Secretario each appear both as an FK_ integer and
' as a string.
Namespace DALDTOs

Public Class DTOActasEquipaPedagogica

    'Propriedades
    Public Property PK_EquipaPedagogicaActas As Integer
    Public Property Data As String
    Public Property Hora As String
    Public Property FK_Presidente As Integer
    Public Property Presidente As String
    Public Property FK_Secretario As Integer
    Public Property Secretario As String    
    Public Property ActaBloqueada As Boolean

    'Constructor
    Public Sub New(ByVal PKEquipaPedagogicaActas As Integer, ByVal DataActa As String, ByVal HoraActa As String, ByVal FKPresidente As Integer, ByVal PresidenteActa As String, ByVal FKSecretario As Integer,
                   ByVal SecretarioActa As String, ByVal Bloqueada As Boolean)

        ' Parameter names differ from the properties they fill, for example DataActa sets Data and
        ' Bloqueada sets ActaBloqueada, so watch the argument order when calling.
        _PK_EquipaPedagogicaActas = PKEquipaPedagogicaActas
        _Data = DataActa
        _Hora = HoraActa
        _FK_Presidente = FKPresidente
        _Presidente = PresidenteActa
        _FK_Secretario = FKSecretario
        _Secretario = SecretarioActa    
        _ActaBloqueada = Bloqueada

    End Sub


End Class

End Namespace
