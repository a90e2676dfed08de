' Declares ProvasRecuperacaoService as a public class with no members, in the Services namespace.
Namespace Services
Public Class ProvasRecuperacaoService

End Class

End Namespace
