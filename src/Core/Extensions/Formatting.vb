Namespace Global.InovarMais.Core.Extensions

    ''' <summary>Imported by callers (Imports ...Core.Extensions.Formatting); nothing in it is used.</summary>
    Public Module Formatting
    End Module

End Namespace
