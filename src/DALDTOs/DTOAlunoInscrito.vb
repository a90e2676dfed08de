Namespace DALDTOs
''' <summary>
''' Classe que representa a informação básica do Aluno - Processo e Nome
''' </summary>
Public Class DTOAlunoInscrito


    ''' <summary>
    ''' Stored as passed; nothing checks that the number is positive or unique.
    ''' </summary>
    Property Processo As Integer
    Property NomeAluno As String

    ''' <summary>
    ''' Construtor que preenxe a informação do model
    ''' </summary>
    Public Sub New(ByVal numeroProcesso As Integer, ByVal aluno As String)
        Me.Processo = numeroProcesso
        Me.NomeAluno = aluno
    End Sub
End Class
End Namespace
