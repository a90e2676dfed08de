Namespace Global.InovarMais.Core.[Shared]

    ''' <summary>The installation's databases, as SQL.Q / SQL.X / SQL.GetConnectionString name them (see SQL.ProviderName).</summary>
    Public Enum BdItem
        DBRecorrente
        Recorrente
        GALMELIO_MAIS
        GALMELIO_RECORRENTE
        DBIdentidade
        Ident
        SMid
        Sqldw
        DBMisi
        MISI
    End Enum

End Namespace
