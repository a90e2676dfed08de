Namespace Global.InovarMais.Core.[Shared]

    ''' <summary>Which subsystems this installation has.</summary>
    Public NotInheritable Class SubSistema

        Private Sub New()
        End Sub

        ''' <summary>True when the recurrent-teaching database is configured (its connection string is known).</summary>
        Public Shared ReadOnly Property TemRecorrente As Boolean
            Get
                Return SQL.GetConnectionString(BdItem.DBRecorrente) <> ""
            End Get
        End Property

    End Class

End Namespace
