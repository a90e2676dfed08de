#Region "Imports"
Imports System.Web.Security
Imports SubSonic
Imports SubSonic.Utilities
Imports InovarRecorrenteDAL
#End Region
Namespace Services

    Public Class DocenteService

        Public Function VerificaSeLoginExistente(ByVal login As String) As Boolean
            ' Checks the default Membership provider, not the named provider behind
            ' InovarMembership, and returns true when that login already exists.
            Return Membership.GetUser(login) IsNot Nothing
        End Function


    End Class

End Namespace
