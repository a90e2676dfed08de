' Carries one DTOActasOutrosElementos entry: its key plus a Disciplina string and a Professor
' string, all set by the only constructor.
Namespace DALDTOs

Public Class DTOActasOutrosElementos

    'Propriedades
    Public Property PK_EquipaPedagogicaActasOutrosElementos As Integer
    Public Property Disciplina As String
    Public Property Professor As String

    'Constructor
    Public Sub New(ByVal PKEquipaPedagogicaActasOutrosElementos As Integer, ByVal OutroDisciplina As String, ByVal OutroProfessor As String)

        ' OutroDisciplina and OutroProfessor fill Disciplina and Professor, in that order.
        _PK_EquipaPedagogicaActasOutrosElementos = PKEquipaPedagogicaActasOutrosElementos
        _Disciplina = OutroDisciplina
        _Professor = OutroProfessor

    End Sub


End Class
End Namespace
