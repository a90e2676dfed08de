Namespace DALDTOs
    ''' <summary>
    ''' A course with its curriculum rows, as listed for editing.
    ''' </summary>
    Public Class DTOCursoNew

        Public Property PK_Curso As Integer
        Public Property Nome As String
        Public Property FK_NivelEnsino As Integer
        Public Property CodigoInterno As String
        Public Property CursoOficial As Boolean
        ''' <summary>
        ''' The constructor stores the caller's list reference rather than a copy, so adding or
        ''' removing rows through either reference changes both, and a Nothing list is stored as it
        ''' is.
        ''' </summary>
        Public Property ListaMatriz As List(Of DTOMatrizDoCursoNew)
        ''' <summary>
        ''' Cod_ME is an Integer here, while DTOEquivalenciaDisciplinasMISI keeps its Cod_ME as a
        ''' String.
        ''' </summary>
        Public Property Cod_ME As Integer

        ''' <summary>
        ''' Each argument goes to the property in the same position without any check, so empty
        ''' names or codes pass through unchanged.
        ''' </summary>
        Public Sub New(ByVal idCurso As Integer, ByVal nome As String, ByVal idNivelEnsino As Integer, ByVal codigoInterno As String, ByVal cursoOficial As Boolean, ByVal listaMatriz As List(Of DTOMatrizDoCursoNew), ByVal codME As Integer)
            Me.PK_Curso = idCurso
            Me.Nome = nome
            Me.FK_NivelEnsino = idNivelEnsino
            Me.CodigoInterno = codigoInterno
            Me.CursoOficial = cursoOficial
            Me.ListaMatriz = listaMatriz
            Me.Cod_ME = codME
        End Sub

    End Class
End Namespace
