Namespace DALDTOs
    ''' <summary>
    ''' A subject with its MISI code and parameter, for the MISI subject equivalence list.
    ''' </summary>
    Public Class DTOEquivalenciaDisciplinasMISI

        Public Property PK_Disciplina As Integer
        Public Property NomeDisciplina As String
        Public Property Cod_ME As String
        Public Property Parametro_DisciplinaMISI As String

        Public Sub New(ByVal idDisciplina As Integer, ByVal nomeDisciplina As String, ByVal codME As String, ByVal parametro As String)
            Me.PK_Disciplina = idDisciplina
            Me.NomeDisciplina = nomeDisciplina
            Me.Cod_ME = codME
            Me.Parametro_DisciplinaMISI = parametro
        End Sub

    End Class
End Namespace
