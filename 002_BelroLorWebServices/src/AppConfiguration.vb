''' <summary>
''' Where the web services' settings come from: the site's web.config. The helpdesk database is its
''' connectionStrings entry SqlServerConnectionString, the entry that the console (001) edits.
''' </summary>
Public Module AppConfiguration

    Public ReadOnly Property ConnectionStringSettings() As System.Configuration.ConnectionStringSettings
        Get
            Return System.Configuration.ConfigurationManager.ConnectionStrings("SqlServerConnectionString")
        End Get
    End Property

End Module
