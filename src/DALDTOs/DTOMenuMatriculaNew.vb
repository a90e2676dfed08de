' Represents one discipline line within an enrollment: the line and enrollment keys, the
' discipline, option-group and component keys, the discipline name, Turno, a DisciplinaNaMatricula
' flag, the ClassFinal grade, and nine module slots named Modulo10_1 through Modulo12_3. An
' eighteen-argument constructor fills every field, and each property then gets or sets its field
' without checks. The module slots hold references to DTOMenuMatriculaModuloNew objects. A caller
' that wants slots independent of a shared module object can pass the results of
' DTOMenuMatriculaModuloNew.Clone.
Namespace DALDTOs
    Public Class DTOMenuMatriculaNew

        'PK
        Private _PK_LinhaMatricula As Integer

        ''' <summary>
        ''' Set once from idMatricula; nothing here ties it to an existing enrollment key.
        ''' </summary>
        Private _FK_Matricula As Integer

        'Disciplinas
        Private _FK_Disciplina As Integer
        Private _FK_GrupoOpcaoDisciplinar As Integer
        Private _NomeDisciplina As String

        ''' <summary>
        ''' Turno is a plain Integer with no range check, so any value, including 0, is stored.
        ''' </summary>
        Private _Turno As Integer

        ''' <summary>
        ''' Boolean defaults to False, but the constructor always sets this from discMatricula, so
        ''' every instance has it assigned explicitly.
        ''' </summary>
        Private _DisciplinaNaMatricula As Boolean

        'Classificação Final
        Private _ClassFinal As Integer

        'Módulos
        Private _Modulo10_1 As DTOMenuMatriculaModuloNew
        Private _Modulo10_2 As DTOMenuMatriculaModuloNew
        Private _Modulo10_3 As DTOMenuMatriculaModuloNew
        Private _Modulo11_1 As DTOMenuMatriculaModuloNew
        Private _Modulo11_2 As DTOMenuMatriculaModuloNew
        Private _Modulo11_3 As DTOMenuMatriculaModuloNew
        Private _Modulo12_1 As DTOMenuMatriculaModuloNew
        Private _Modulo12_2 As DTOMenuMatriculaModuloNew
        Private _Modulo12_3 As DTOMenuMatriculaModuloNew

        ''' <summary>
        ''' _FK_Componente comes from idComp, the fifth constructor argument, even though it is
        ''' declared after the module slots.
        ''' </summary>
        Private _FK_Componente As Integer

        ''' <summary>
        ''' ClassFinal is an Integer, so a fractional grade cannot be stored here; a caller holding
        ''' one must round or truncate it first.
        ''' </summary>
        Public Property ClassFinal() As Integer
            Get
                Return _ClassFinal
            End Get
            Set(ByVal value As Integer)
                _ClassFinal = value
            End Set
        End Property

        Public Property PK_LinhaMatricula() As Integer
            Get
                Return _PK_LinhaMatricula
            End Get
            Set(ByVal value As Integer)
                _PK_LinhaMatricula = value
            End Set
        End Property

        Public Property FK_Matricula() As Integer
            Get
                Return _FK_Matricula
            End Get
            Set(ByVal value As Integer)
                _FK_Matricula = value
            End Set
        End Property

        Public Property FK_Disciplina() As Integer
            Get
                Return _FK_Disciplina
            End Get
            Set(ByVal value As Integer)
                _FK_Disciplina = value
            End Set
        End Property

        Public Property FK_GrupoOpcaoDisciplinar() As Integer
            Get
                Return _FK_GrupoOpcaoDisciplinar
            End Get
            Set(ByVal value As Integer)
                _FK_GrupoOpcaoDisciplinar = value
            End Set
        End Property

        Public Property NomeDisciplina() As String
            Get
                Return _NomeDisciplina
            End Get
            Set(ByVal value As String)
                _NomeDisciplina = value
            End Set
        End Property

        Public Property Turno() As Integer
            Get
                Return _Turno
            End Get
            Set(ByVal value As Integer)
                _Turno = value
            End Set
        End Property

        Public Property DisciplinaNaMatricula() As Boolean
            Get
                Return _DisciplinaNaMatricula
            End Get
            Set(ByVal value As Boolean)
                _DisciplinaNaMatricula = value
            End Set
        End Property

        Public Property FK_Componente() As Integer
            Get
                Return _FK_Componente
            End Get
            Set(ByVal value As Integer)
                _FK_Componente = value
            End Set
        End Property

        ''' <summary>
        ''' The nine Modulo properties are all the same shape: each returns or replaces one slot
        ''' reference. Any slot may be Nothing, so readers must check it before using NotaModulo or
        ''' DataModulo.
        ''' </summary>
        Public Property Modulo10_1() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo10_1
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo10_1 = value
            End Set
        End Property

        Public Property Modulo10_2() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo10_2
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo10_2 = value
            End Set
        End Property

        Public Property Modulo10_3() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo10_3
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo10_3 = value
            End Set
        End Property

        Public Property Modulo11_1() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo11_1
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo11_1 = value
            End Set
        End Property

        Public Property Modulo11_2() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo11_2
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo11_2 = value
            End Set
        End Property

        Public Property Modulo11_3() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo11_3
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo11_3 = value
            End Set
        End Property


        Public Property Modulo12_1() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo12_1
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo12_1 = value
            End Set
        End Property

        Public Property Modulo12_2() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo12_2
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo12_2 = value
            End Set
        End Property

        Public Property Modulo12_3() As DTOMenuMatriculaModuloNew
            Get
                Return _Modulo12_3
            End Get
            Set(ByVal value As DTOMenuMatriculaModuloNew)
                _Modulo12_3 = value
            End Set
        End Property

        ''' <summary>
        ''' Arguments go by position: the first five are Integer keys, and m101 to m123 are nine
        ''' arguments of the same type, so a slot passed one place off still compiles and lands in
        ''' the wrong Modulo property.
        ''' </summary>
        Sub New(ByVal idLinhaMatricula As Integer, ByVal idMatricula As Integer, ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal idComp As Integer, ByVal nomeDisc As String, ByVal nTurno As Integer, ByVal discMatricula As Boolean, ByVal CF As Integer,
            ByVal m101 As DTOMenuMatriculaModuloNew, ByVal m102 As DTOMenuMatriculaModuloNew, ByVal m103 As DTOMenuMatriculaModuloNew, ByVal m111 As DTOMenuMatriculaModuloNew, ByVal m112 As DTOMenuMatriculaModuloNew, ByVal m113 As DTOMenuMatriculaModuloNew,
            ByVal m121 As DTOMenuMatriculaModuloNew, ByVal m122 As DTOMenuMatriculaModuloNew, ByVal m123 As DTOMenuMatriculaModuloNew)
            ' Scalar fields are set first and the module slots after; the order has no effect
            ' because each field is written exactly once.
            _FK_Componente = idComp
            _ClassFinal = CF
            _DisciplinaNaMatricula = discMatricula
            _PK_LinhaMatricula = idLinhaMatricula
            _FK_Matricula = idMatricula
            _FK_Disciplina = idDisciplina
            _FK_GrupoOpcaoDisciplinar = idGrupo
            _NomeDisciplina = nomeDisc
            _Turno = nTurno

            ' Each slot keeps the reference it was given, so passing the same module object for
            ' two slots makes both properties point to one object, and changes made through one
            ' appear in the other.
            _Modulo10_1 = m101
            _Modulo10_2 = m102
            _Modulo10_3 = m103
            _Modulo11_1 = m111
            _Modulo11_2 = m112
            _Modulo11_3 = m113
            _Modulo12_1 = m121
            _Modulo12_2 = m122
            _Modulo12_3 = m123
        End Sub
    End Class
End Namespace
