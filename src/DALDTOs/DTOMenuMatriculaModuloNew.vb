' Carries one module cell of an enrollment line (key, number, grade, date, situation key, display
' text and equivalence flag) as auto-properties filled by the constructor.
Namespace DALDTOs
    Public Class DTOMenuMatriculaModuloNew

        Public Property Pk_HabModulo As Integer
        Public Property NumeroModulo As Integer
        Public Property NotaModulo As Integer
        Public Property DataModulo As Date
        Public Property Fk_Situacao As Integer
        Public Property ValorMostrar As String
        Public Property Equivalencia As Boolean

        Public Sub New(ByVal idMod As Integer, ByVal nModulo As Integer, ByVal nota As Integer, ByVal data As Date, ByVal idSituacao As Integer, ByVal valorParaMostrar As String, ByVal eEquivalencia As Boolean)
            Me.ValorMostrar = valorParaMostrar
            Me.Pk_HabModulo = idMod
            Me.NumeroModulo = nModulo
            Me.NotaModulo = nota
            Me.DataModulo = data
            Me.Fk_Situacao = idSituacao
            Me.Equivalencia = eEquivalencia
        End Sub

        ''' <summary>
        ''' Builds a new instance from the current seven values; each one is a value type or an
        ''' immutable String, so the copy shares no changeable state with this instance.
        ''' </summary>
        Public Function Clone() As DTOMenuMatriculaModuloNew
            Return New DTOMenuMatriculaModuloNew(Me.Pk_HabModulo, Me.NumeroModulo, Me.NotaModulo, Me.DataModulo, Me.Fk_Situacao, Me.ValorMostrar, Me.Equivalencia)
        End Function
    End Class
End Namespace
