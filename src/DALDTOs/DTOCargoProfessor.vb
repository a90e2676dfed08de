Namespace DALDTOs
    ''' <summary>
    ''' A role a teacher holds in a class: Tipo 1 is class director, Tipo 2 is course director.
    ''' </summary>
    Public Class DTOCargoProfessor

        Public Property IDTurma As Integer
        Public Property Tipo As Integer
        Public Property Descricao As String

        Public Sub New(ByVal idTurma As Integer, ByVal tipo As Integer, ByVal descricao As String)
            Me.IDTurma = idTurma
            Me.Tipo = tipo
            Me.Descricao = descricao
        End Sub

    End Class
End Namespace
