' Namespaces that callers import but take nothing from. They only need to exist.

Namespace Global.InovarMais.Core.Linq
End Namespace

Namespace Global.InovarMais.Core.Structs
End Namespace

Namespace Global.InovarMais.Core.Internals
End Namespace

Namespace Global.InovarMais.Core.Interfaces.Services
End Namespace

' Keep this one empty: a file imports it together with ...Core.Extensions.Data and calls
' DataTable.Distinct(String), which a second match here would make ambiguous.
Namespace Global.InovarServices.Core.Extensions
End Namespace
