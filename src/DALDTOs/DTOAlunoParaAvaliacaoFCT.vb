' Carries one DTOAlunoParaAvaliacaoFCT row: the student key, name, process and order numbers, then
' parallel notes, dates, matricula line IDs, turma keys and years for the slots 1Ano, 2Ano and
' 3Ano, plus Nota_Final, all set by one constructor.
Namespace DALDTOs

Public Class DTOAlunoParaAvaliacaoFCT

    'Propriedades
    Public Property FK_Aluno As Integer
    Public Property Nome_Aluno As string
    Public Property Numero_Processo As Integer
    Public Property Numero_Ordem As Integer
    ''' <summary>
    ''' Notes are Double values, and nothing here rounds or range-checks them.
    ''' </summary>
    Public Property Nota_1Ano As double
    Public Property Nota_2Ano As double
    Public Property Nota_3Ano As double
    ''' <summary>
    ''' The date for each year slot is a string, not a Date value.
    ''' </summary>
    Public Property Data_1Ano As string
    Public Property Data_2Ano As string
    Public Property Data_3Ano As string
    Public Property IDLinhaMatricula_1Ano As Integer
    Public Property IDLinhaMatricula_2Ano As Integer
    Public Property IDLinhaMatricula_3Ano As Integer
    Public Property FKTurma_1Ano As Integer
    Public Property FKTurma_2Ano As Integer
    Public Property FKTurma_3Ano As Integer

    ''' <summary>
    ''' Each suffix group holds one value per slot, filled from the constructor parameter with the
    ''' matching suffix.
    ''' </summary>
    Public Property AnoLectivo_1Ano As Integer
    Public Property AnoLectivo_2Ano As Integer
    Public Property AnoLectivo_3Ano As Integer

    ''' <summary>
    ''' Nota_Final is taken as an argument rather than derived from the three yearly notes, so
    ''' callers must compute it and keep it consistent with them.
    ''' </summary>
    Public Property Nota_Final As double


    'Constructor
    Public Sub New(ByVal FKAluno As Integer, ByVal NomeAluno As string, ByVal NumeroProcesso As Integer, ByVal NumeroOrdem As Integer,
                   ByVal Nota1Ano As double, ByVal Nota2Ano As double, ByVal Nota3Ano As double, ByVal Data1Ano As string, Data2Ano As string, Data3Ano As string,
                   ByVal IDLinhaMatricula1Ano As Integer, ByVal IDLinhaMatricula2Ano As Integer, ByVal IDLinhaMatricula3Ano As Integer,
                   ByVal FKTurma1Ano As Integer, ByVal FKTurma2Ano As Integer, ByVal FKTurma3Ano As Integer, ByVal AnoLectivo1Ano As Integer, ByVal AnoLectivo2Ano As Integer, ByVal AnoLectivo3Ano As Integer, ByVal NotaFinal As Double)


        ' Parameter order is key, name, process, order, three notes, three dates, three matricula
        ' line IDs, three turma keys, three years, then the final note.
        _FK_Aluno = FKAluno
        _Nome_Aluno = NomeAluno
        _Numero_Processo = NumeroProcesso
        _Numero_Ordem = NumeroOrdem
        _Nota_1Ano = Nota1Ano
        _Nota_2Ano = Nota2Ano
        _Nota_3Ano = Nota3Ano
        _Data_1Ano = Data1Ano
        _Data_2Ano = Data2Ano
        _Data_3Ano = Data3Ano

        _IDLinhaMatricula_1Ano = IDLinhaMatricula1Ano
        _IDLinhaMatricula_2Ano = IDLinhaMatricula2Ano
        _IDLinhaMatricula_3Ano = IDLinhaMatricula3Ano

        _FKTurma_1Ano = FKTurma1Ano
        _FKTurma_2Ano = FKTurma2Ano
        _FKTurma_3Ano = FKTurma3Ano


        _AnoLectivo_1Ano = AnoLectivo1Ano
        _AnoLectivo_2Ano = AnoLectivo2Ano
        _AnoLectivo_3Ano = AnoLectivo3Ano

        _Nota_Final = NotaFinal


    End Sub

End Class
End Namespace
