Namespace DALDTOs
    ''' <summary>
    ''' A teacher as listed and edited by the school, with the login and password used when a user
    ''' is created for him.
    ''' </summary>
    Public Class DTOProfessores

        Public Property Nome As String
        Public Property NomeReduzido As String
        Public Property NumeroContribuinte As String
        Public Property Email As String
        Public Property FK_Escola As Integer
        ''' <summary>
        ''' Key of the teacher; FK_Escola, declared just before it, is the school's key, and both
        ''' are Integers.
        ''' </summary>
        Public Property PK_Professor As Integer
        Public Property Telefone As String
        Public Property NumBI As String
        Public Property Login As String
        ''' <summary>
        ''' Stored exactly as passed, with no change; the constructor takes it right after login.
        ''' </summary>
        Public Property Passw As String
        ''' <summary>
        ''' Set from the last argument, professorExterno.
        ''' </summary>
        Public Property Professor_Externo As Boolean

        ''' <summary>
        ''' idEscola comes before idProfessor, and both are Integers, so swapping them compiles and
        ''' runs without error; keep the order.
        ''' </summary>
        Public Sub New(ByVal nome As String, ByVal nomeReduzido As String, ByVal numeroContribuinte As String, ByVal email As String, ByVal idEscola As Integer, ByVal idProfessor As Integer, ByVal telefone As String, ByVal numBI As String, ByVal login As String, ByVal passw As String, ByVal professorExterno As Boolean)
            Me.Nome = nome
            Me.NomeReduzido = nomeReduzido
            Me.NumeroContribuinte = numeroContribuinte
            Me.Email = email
            Me.FK_Escola = idEscola
            Me.PK_Professor = idProfessor
            Me.Telefone = telefone
            Me.NumBI = numBI
            Me.Login = login
            Me.Passw = passw
            Me.Professor_Externo = professorExterno
        End Sub

    End Class
End Namespace
