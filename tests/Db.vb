Imports Npgsql
Imports Xunit

'The tests share the back end's module state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Puts each test's rows into the database that stubs/start-db made, after emptying it.
Module Db
    Private Const ConnectString As String = "Host=localhost;Database=timeentry;Username=postgres;Password=postgres"

    Public Function Scalar(ByVal sql As String) As Object
        Using connection As New NpgsqlConnection(ConnectString)
            connection.Open()
            Return New NpgsqlCommand(sql, connection).ExecuteScalar()
        End Using
    End Function

    Public Sub Reset(ByVal rows As String)
        Scalar("TRUNCATE Security, SecuritySettings, Employee, Project, Activity, EmployeeControl, TimeEntry; " &
               "INSERT INTO Security VALUES ('SUPERVISOR', 'secret', NULL); " & rows)
    End Sub

    Public Function LoggedIn(ByVal user As String, ByVal password As String) As BQVistaGadget90.MyDatabase
        Dim db As New BQVistaGadget90.MyDatabase()
        Assert.Equal("", db.Login(user, password))
        Return db
    End Function
End Module
