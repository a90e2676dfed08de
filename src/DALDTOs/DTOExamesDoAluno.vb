' Holds one subject's exam data for a student: the subject name, a situation text, two parallel
' sets of nine module flags, a module count and three year flags. All of them are set in a single
' constructor call.
Namespace DALDTOs
''' <summary>
''' Classe que representa a informação acerca dos exames de um determinado aluno
''' </summary>
Public Class DTOExamesDoAluno

    Property NomeDisciplina As String
    Property Situacao As String

    ''' <summary>
    ''' Mod1 to Mod9 are set from exMod1 to exMod9 by position, and nothing links them to
    ''' NumeroModulos.
    ''' </summary>
    Property Mod1 As Boolean
    Property Mod2 As Boolean
    Property Mod3 As Boolean
    Property Mod4 As Boolean
    Property Mod5 As Boolean
    Property Mod6 As Boolean
    Property Mod7 As Boolean
    Property Mod8 As Boolean
    Property Mod9 As Boolean
    ''' <summary>
    ''' The count is stored as given and is not checked against the nine flags, so it can be zero or
    ''' larger than nine.
    ''' </summary>
    Property NumeroModulos As Integer

    ''' <summary>
    ''' temMod1 to temMod9 form a second set of nine flags, set from temExMod1 to temExMod9 by
    ''' position.
    ''' </summary>
    Property temMod1 As Boolean
    Property temMod2 As Boolean
    Property temMod3 As Boolean
    Property temMod4 As Boolean
    Property temMod5 As Boolean
    Property temMod6 As Boolean
    Property temMod7 As Boolean
    Property temMod8 As Boolean
    Property temMod9 As Boolean

    ''' <summary>
    ''' Three flags tied to the year numbers 10, 11 and 12, set from exame10, exame11 and exame12.
    ''' </summary>
    Property exameAno10 As Boolean
    Property exameAno11 As Boolean
    Property exameAno12 As Boolean

    ''' <summary>
    ''' Cosntrutor que preenche informação do model
    ''' </summary>
    Public Sub New(ByVal disciplina As String, ByVal sit As String, ByVal exMod1 As Boolean, ByVal exMod2 As Boolean, ByVal exMod3 As Boolean, _
                   ByVal exMod4 As Boolean, ByVal exMod5 As Boolean, ByVal exMod6 As Boolean, _
                   ByVal exMod7 As Boolean, ByVal exMod8 As Boolean, ByVal exMod9 As Boolean, _
                   ByVal nModulos As Integer, _
                   ByVal temExMod1 As Boolean, ByVal temExMod2 As Boolean, ByVal temExMod3 As Boolean, ByVal temExMod4 As Boolean, ByVal temExMod5 As Boolean, _
                   ByVal temExMod6 As Boolean, ByVal temExMod7 As Boolean, ByVal temExMod8 As Boolean, ByVal temExMod9 As Boolean, _
                   ByVal exame10 As Boolean, ByVal exame11 As Boolean, ByVal exame12 As Boolean)
        ' The arguments are positional and mostly Boolean, so swapping two of them still compiles
        ' but stores the wrong flags. Each one is copied straight into its property without
        ' validation.
        Me.NumeroModulos = nModulos

        Me.NomeDisciplina = disciplina
        Me.Situacao = sit

        Me.Mod1 = exMod1
        Me.Mod2 = exMod2
        Me.Mod3 = exMod3
        Me.Mod4 = exMod4
        Me.Mod5 = exMod5
        Me.Mod6 = exMod6
        Me.Mod7 = exMod7
        Me.Mod8 = exMod8
        Me.Mod9 = exMod9

        Me.temMod1 = temExMod1
        Me.temMod2 = temExMod2
        Me.temMod3 = temExMod3
        Me.temMod4 = temExMod4
        Me.temMod5 = temExMod5
        Me.temMod6 = temExMod6
        Me.temMod7 = temExMod7
        Me.temMod8 = temExMod8
        Me.temMod9 = temExMod9

        Me.exameAno10 = exame10
        Me.exameAno11 = exame11
        Me.exameAno12 = exame12

    End Sub

End Class
End Namespace
