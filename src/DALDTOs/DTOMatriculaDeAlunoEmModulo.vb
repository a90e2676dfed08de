Namespace DALDTOs
    ''' <summary>
    ''' A student's enrolment in a module, ordered by Ordem.
    ''' </summary>
    Public Class DTOMatriculaDeAlunoEmModulo

        Public Property Ordem As Integer

    End Class
End Namespace
