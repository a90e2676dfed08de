' Pairs FK_Aluno and PK_Matricula with a Lista_Disciplinas list of integers.
Namespace DALDTOs

Public Class DTOAlunoDisciplinasLimiteFaltas

    'Propriedades
    Public Property FK_Aluno As Integer
    Public Property PK_Matricula As Integer
    Public Property Lista_Disciplinas As List(Of Integer)

    'Constructor
    Public Sub New(ByVal FKAluno As Integer, ByVal PKMatricula As Integer, ByVal ListaDisciplinas As list(Of Integer))

        _FK_Aluno = FKAluno
        _PK_Matricula = PKMatricula
        ' The list reference is stored as given, so later changes to the caller's list show
        ' through here.
        _Lista_Disciplinas = ListaDisciplinas

    End Sub


End Class
End Namespace
