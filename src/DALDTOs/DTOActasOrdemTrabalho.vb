Namespace DALDTOs

''' <summary>
''' A plain data holder filled by the constructor; both properties stay writable afterwards.
''' </summary>
Public Class DTOActasOrdemTrabalho

    'Propriedades
    Public Property PK_EquipaPedagogicaActasOrdemTrabalhos As Integer
    Public Property Descricao As String

    'Constructor
    Public Sub New(ByVal PKEquipaPedagogicaActasOrdemTrabalhos As Integer, ByVal OrdemTrabalhos As String)


        ' Writes the auto-properties' backing fields directly; a Nothing string is stored as it
        ' is.
        _PK_EquipaPedagogicaActasOrdemTrabalhos = PKEquipaPedagogicaActasOrdemTrabalhos
        ' The OrdemTrabalhos argument is stored as Descricao.
        _Descricao = OrdemTrabalhos

    End Sub


End Class
End Namespace
