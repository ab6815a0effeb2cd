Option Strict Off
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' This default is used when the application's configuration supplies no ConnectString. Any
        ''' Provider part is stripped before Npgsql receives the rest.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=SQLOLEDB;Host=localhost;Database=timeentry;Username=postgres;Password=postgres")>
        Public ReadOnly Property ConnectString() As String
            Get
                ' The settings are looked up by property name, so the name in Me(...) must match
                ' the setting's name.
                Return CType(Me("ConnectString"), String)
            End Get
        End Property

        'SQL, or JET for an Access file.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("SQL")>
        Public ReadOnly Property DataProvider() As String
            Get
                ' This is read by getBQConnectString and stored in gs_DataProvider.
                Return CType(Me("DataProvider"), String)
            End Get
        End Property
    End Class
End Namespace
