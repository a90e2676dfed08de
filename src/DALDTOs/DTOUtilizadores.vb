' Holds one user row: key, integer process number, name, login, e-mail and a single Perfis string.
' A six-argument constructor sets all of them.
Namespace DALDTOs
Public Class DTOUtilizadores

    Public Sub New(ByVal PKUtilizador As Integer, ByVal NumProcesso As Integer, ByVal NomeUtilizador As String, ByVal LoginUtilizador As String, ByVal EmailUtilizador As String, ByVal PerfisUtilizador As String)


        Me.PK_Utilizador = PKUtilizador
        Me.Processo = NumProcesso
        Me.Utilizador = NomeUtilizador
        Me.Login = LoginUtilizador
        Me.Email = EmailUtilizador
        Me.Perfis = PerfisUtilizador

    End Sub

    Public Property PK_Utilizador() As Integer
    Public Property Processo() As Integer
    Public Property Utilizador() As String
    Public Property Login() As String
    Public Property Email() As String
    ''' <summary>
    ''' One String, so any set of profiles arrives already combined; this class does not split it.
    ''' </summary>
    Public Property Perfis() As String
End Class
End Namespace
