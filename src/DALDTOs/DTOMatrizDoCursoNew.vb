' Describes one row of a course's curricular matrix: the row key, the course key, an Ordem
' position, the CargaHoraria, the discipline, option-group, evaluation-type and component keys,
' the discipline name, and a list of DTODistribuicaoDaMatrizNew entries. A ten-argument
' constructor fills every field, and the properties then get and set those fields without
' validation.
Namespace DALDTOs
    Public Class DTOMatrizDoCursoNew

        'PK
        Private _PK_MatrizCurricular As Integer

        'ID Curso
        Private _FK_Curso As Integer
        ''' <summary>
        ''' Ordem is stored exactly as given; nothing in this class keeps it unique or in sequence
        ''' across the rows of a course.
        ''' </summary>
        Private _Ordem As Integer
        'Carga Horária
        Private _CargaHoraria As Double
        'ID Disciplina
        Private _FK_Disciplina As Integer
        'ID Opcao Disciplinar
        Private _FK_GrupoOpcaoDisciplinar As Integer
        'ID Tipo de Avaliação
        Private _FK_TipoAvaliacao As Integer

        'Lista de Distribuição
        Private _ListaDistribuicao As List(Of DTODistribuicaoDaMatrizNew)

        'Nome Disciplina
        Private _NomeDisciplina As String

        ''' <summary>
        ''' FK_Componente comes from idComp, the last constructor parameter, although the body
        ''' assigns it first; the order of assignment has no effect because each field is set only
        ''' once.
        ''' </summary>
        Private _FK_Componente As Integer

        Public Property FK_Componente() As Integer
            Get
                Return _FK_Componente
            End Get
            Set(ByVal value As Integer)
                _FK_Componente = value
            End Set
        End Property

        Public Property PK_MatrizCurricular() As Integer
            Get
                Return _PK_MatrizCurricular
            End Get
            Set(ByVal value As Integer)
                _PK_MatrizCurricular = value
            End Set
        End Property

        Public Property FK_Curso() As Integer
            Get
                Return _FK_Curso
            End Get
            Set(ByVal value As Integer)
                _FK_Curso = value
            End Set
        End Property

        Public Property Ordem() As Integer
            Get
                Return _Ordem
            End Get
            Set(ByVal value As Integer)
                _Ordem = value
            End Set
        End Property

        ''' <summary>
        ''' Held as a Double, so fractional hours such as 1.5 are kept; a value like 0.1 has no
        ''' exact binary form, so comparing sums of these values with = can be off by a tiny margin.
        ''' </summary>
        Public Property CargaHoraria() As Double
            Get
                Return _CargaHoraria
            End Get
            Set(ByVal value As Double)
                _CargaHoraria = value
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

        Public Property FK_TipoAvaliacao() As Integer
            Get
                Return _FK_TipoAvaliacao
            End Get
            Set(ByVal value As Integer)
                _FK_TipoAvaliacao = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored list itself, so callers edit this row's distribution list
        ''' directly.
        ''' </summary>
        Public Property ListaDistribuicao() As List(Of DTODistribuicaoDaMatrizNew)
            Get
                Return _ListaDistribuicao
            End Get
            Set(ByVal value As List(Of DTODistribuicaoDaMatrizNew))
                _ListaDistribuicao = value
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
        
        ''' <summary>
        ''' All ten arguments are positional, and six of them are Integer keys in a row, so passing
        ''' idGrupo where idDisciplina belongs still compiles.
        ''' </summary>
        Public Sub New(ByVal idMatriz As Integer, ByVal idCurso As Integer, ByVal nOrdem As Integer, ByVal carga As Double, ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal idTipoAval As Integer, ByVal lDistribuicao As List(Of DTODistribuicaoDaMatrizNew), ByVal nome As String, ByVal idComp As Integer)
            _FK_Componente = idComp
            _PK_MatrizCurricular = idMatriz
            _FK_Curso = idCurso
            _Ordem = nOrdem
            _CargaHoraria = carga
            _FK_Disciplina = idDisciplina
            _FK_GrupoOpcaoDisciplinar = idGrupo
            _FK_TipoAvaliacao = idTipoAval
            ' Stores the caller's list reference as it is; Nothing is accepted, and
            ' ListaDistribuicao then returns Nothing.
            _ListaDistribuicao = lDistribuicao
            _NomeDisciplina = nome
        End Sub
    End Class
End Namespace
