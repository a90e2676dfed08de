''' <summary>
''' Read-only view of a student record: process number, name, birth data, parents, document and tax
''' numbers, and an Existe flag. LoadAluno takes a process number and is the only member that can
''' change state, so the properties are read after it.
''' </summary>
Public Interface IEntidade
    ReadOnly Property PK_Alunos() As Integer
    ReadOnly Property Processo() As Integer
    ReadOnly Property Nome() As String
    ReadOnly Property DataNascimento() As String
    ReadOnly Property Idade() As Integer
    ReadOnly Property Pai() As String
    ReadOnly Property Mae() As String
    ReadOnly Property N_Benef() As String
    ReadOnly Property Cedula() As String
    ReadOnly Property Passaporte() As String
    ReadOnly Property NIB() As String
    ReadOnly Property BI() As Integer
    ReadOnly Property NFiscal() As Integer
    ReadOnly Property NFiscalPai() As Integer
    ReadOnly Property NFiscalMae() As Integer
    ReadOnly Property Existe() As Boolean

    Sub LoadAluno(ByVal processo As Integer)

End Interface
