' Holds one enrollment as plain data: its key, the student's key and name, a class number, the
' Presencial flag, Idade and Processo, the guardian's name and key, the class key, a list of
' DTODisciplinasMatriculaNew entries, and two dates. The single constructor takes all thirteen
' values by position and stores each one in its backing field. Because that constructor declares
' parameters, VB provides no parameterless one, so every instance starts with all fields assigned.
' The properties then read or replace the fields without checks, so zero keys, Nothing names and a
' Nothing list are all accepted.
Namespace DALDTOs
    Public Class DTOMatriculaNew

        'PK
        Private _PK_Matricula As Integer

        'Dados Utente
        Private _FK_Aluno As Integer
        ''' <summary>
        ''' Kept next to FK_Aluno so the name travels with the key; nothing here checks that the two
        ''' refer to the same student.
        ''' </summary>
        Private _NomeAluno As String

        'Turma
        Private _Numero As Integer
        Private _Presencial As Boolean
        Private _Idade As Integer
        Private _Processo As Integer

        'Encarregado de Educação
        Private _NomeEncEdu As String
        ''' <summary>
        ''' Stored apart from NomeEncEdu in the same way, so the name and the key are only as
        ''' consistent as the values the caller passes.
        ''' </summary>
        Private _FK_EncEdu As Integer

        'Slecções necessárias
        Private _FK_Turma As Integer

        'Lista de Disciplinas
        Private _ListaDisciplinasMatricula As List(Of DTODisciplinasMatriculaNew)

        ''' <summary>
        ''' DateTime is a value type, so neither date can be Nothing; passing Nothing from VB yields
        ''' DateTime.MinValue, which is the only empty value these fields can hold.
        ''' </summary>
        Private _DataMatricula As DateTime
        Private _DataContrato As DateTime

        Public Property DataMatricula() As DateTime
            Get
                Return _DataMatricula
            End Get
            Set(ByVal value As DateTime)
                _DataMatricula = value
            End Set
        End Property


        Public Property DataContrato() As DateTime
            Get
                Return _DataContrato
            End Get
            Set(ByVal value As DateTime)
                _DataContrato = value
            End Set
        End Property

        Public Property PK_Matricula() As Integer
            Get
                Return _PK_Matricula
            End Get
            Set(ByVal value As Integer)
                _PK_Matricula = value
            End Set
        End Property

        Public Property FK_Aluno() As Integer
            Get
                Return _FK_Aluno
            End Get
            Set(ByVal value As Integer)
                _FK_Aluno = value
            End Set
        End Property
        Public Property NomeAluno() As String
            Get
                Return _NomeAluno
            End Get
            Set(ByVal value As String)
                _NomeAluno = value
            End Set
        End Property

        Public Property Numero() As Integer
            Get
                Return _Numero
            End Get
            Set(ByVal value As Integer)
                _Numero = value
            End Set
        End Property
        Public Property Presencial() As Boolean
            Get
                Return _Presencial
            End Get
            Set(ByVal value As Boolean)
                _Presencial = value
            End Set
        End Property
        Public Property Idade() As Integer
            Get
                Return _Idade
            End Get
            Set(ByVal value As Integer)
                _Idade = value
            End Set
        End Property
        Public Property Processo() As Integer
            Get
                Return _Processo
            End Get
            Set(ByVal value As Integer)
                _Processo = value
            End Set
        End Property
        Public Property NomeEncEdu() As String
            Get
                Return _NomeEncEdu
            End Get
            Set(ByVal value As String)
                _NomeEncEdu = value
            End Set
        End Property
        Public Property FK_EncEdu() As Integer
            Get
                Return _FK_EncEdu
            End Get
            Set(ByVal value As Integer)
                _FK_EncEdu = value
            End Set
        End Property
        Public Property FK_Turma() As Integer
            Get
                Return _FK_Turma
            End Get
            Set(ByVal value As Integer)
                _FK_Turma = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored list itself, not a copy, so adding or removing items
        ''' through it changes this record's list directly.
        ''' </summary>
        Public Property ListaDisciplinasMatricula() As List(Of DTODisciplinasMatriculaNew)
            Get
                Return _ListaDisciplinasMatricula
            End Get
            Set(ByVal value As List(Of DTODisciplinasMatriculaNew))
                _ListaDisciplinasMatricula = value
            End Set
        End Property

        ''' <summary>
        ''' Arguments are matched by position, and several neighbouring parameters share a type (the
        ''' Integer keys, the two names, the two dates), so swapped arguments still compile; the
        ''' dates come last here although the body assigns them first.
        ''' </summary>
        Public Sub New(ByVal idMatricula As Integer, ByVal idAluno As Integer, ByVal nome As String, ByVal numTurma As Integer, ByVal ePresencial As Boolean, ByVal idd As Integer, ByVal proc As Integer, ByVal nomeEncarregado As String, _
        ByVal idEncarregado As Integer, ByVal idTurma As Integer, ByVal lista As List(Of DTODisciplinasMatriculaNew), ByVal dataM As DateTime, ByVal dataC As DateTime)
            _DataContrato = dataC
            _DataMatricula = dataM
            _PK_Matricula = idMatricula
            _FK_Aluno = idAluno
            _NomeAluno = nome
            _Numero = numTurma
            _Presencial = ePresencial
            _Idade = idd
            _Processo = proc
            _NomeEncEdu = nomeEncarregado
            _FK_EncEdu = idEncarregado
            _FK_Turma = idTurma
            ' The list reference is kept as given rather than copied, so later changes the caller
            ' makes to that list show up through ListaDisciplinasMatricula.
            _ListaDisciplinasMatricula = lista
        End Sub
    End Class
End Namespace
