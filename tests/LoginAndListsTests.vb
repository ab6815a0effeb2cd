Imports BQVistaGadget90
Imports Xunit

Public Class LoginAndListsTests
    ''' <summary>
    ''' Type 1 links an employee to a project and type 2 to an activity. E1 is linked to P2 and A2,
    ''' and E2, whose BQUser flag is 0, to P1 and A1.
    ''' </summary>
    Private Const TwoOfEach As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, BQUser) VALUES ('E1', 'Ann', 'Lee', 1), ('E2', 'Bob', 'Ray', 0); " &
        "INSERT INTO Project VALUES ('P1', 'Web'), ('P2', 'Audit'); " &
        "INSERT INTO Activity VALUES ('A1', 'Design', true), ('A2', 'Meeting', false); " &
        "INSERT INTO EmployeeControl VALUES ('E1', 1, 'P2'), ('E1', 2, 'A2'), ('E2', 1, 'P1'), ('E2', 2, 'A1'); "

    'E1 logs in with the given main (module 0) and time-entry (module 8) rights.
    Private Function Restricted(ByVal mainRights As String, ByVal timeEntryRights As String) As MyDatabase
        ' Reset empties every table first, so each call starts clean. The Clerk profile gives E1 a
        ' SecName, which turns security on.
        Reset(TwoOfEach & "INSERT INTO Security VALUES ('E1', 'pw', 'Clerk'); " &
              "INSERT INTO SecuritySettings VALUES ('Clerk', 0, '" & mainRights & "'), ('Clerk', 8, '" & timeEntryRights & "');")
        Return LoggedIn("E1", "pw")
    End Function

    <Fact>
    Public Sub Login_AcceptsSupervisorAndBQUser()
        Reset(TwoOfEach & "INSERT INTO Security VALUES ('E1', 'pw', NULL);")
        ' The SUPERVISOR row from Reset has a NULL SecName, so it logs in with security off.
        Assert.True(LoggedIn("SUPERVISOR", "secret").IsLoggedIn)
        Assert.True(LoggedIn("E1", "pw").IsLoggedIn)
    End Sub

    <Fact>
    Public Sub Login_RefusesBlankIdNonBQUserAndWrongPassword()
        Reset(TwoOfEach & "INSERT INTO Security VALUES ('E1', 'pw', NULL), ('E2', 'pw', NULL);")
        Dim db As New MyDatabase()
        Assert.Equal("User ID cannot be blank.", db.Login("", "pw"))
        ' E2 has a Security row and the right password but BQUser 0, and is still refused.
        Assert.Equal("Employee not marked as VelroVio user. Login denied.", db.Login("E2", "pw"))
        Assert.Equal("Incorrect Logon Parameters", db.Login("E1", "PW"))
        Assert.False(db.IsLoggedIn)
    End Sub

    <Fact>
    Public Sub Logout_ClosesTheConnection()
        Reset("")
        LoggedIn("SUPERVISOR", "secret").Logout()
        ' cnGlobal is module-wide state, which is why parallel test runs are disabled.
        Assert.Equal(Data.ConnectionState.Closed, cnGlobal.State)
    End Sub

    <Fact>
    Public Sub Lists_GiveSupervisorEveryRow()
        Reset(TwoOfEach)
        Dim db = LoggedIn("SUPERVISOR", "secret")
        Assert.Equal("[""P1 ; Web"",""P2 ; Audit""]", db.GetProjects())
        Assert.Equal("[""E1 ; Ann Lee"",""E2 ; Bob Ray""]", db.GetEmployees())
        Assert.Equal("[""A1 ; Design"",""A2 ; Meeting""]", db.GetActivities())
    End Sub

    <Fact>
    Public Sub Lists_NarrowForUserWithoutRights22And4()
        ' Main rights "000000001" grant right 8 only. Time-entry rights "1" grant right 0 only, so
        ' rights 22 and 4 are 0 and each list shrinks to E1's own row and E1's linked project and
        ' activity.
        Dim db = Restricted("000000001", "1")
        Assert.Equal("[""P2 ; Audit""]", db.GetProjects())
        Assert.Equal("[""E1 ; Ann Lee""]", db.GetEmployees())
        Assert.Equal("[""A2 ; Meeting""]", db.GetActivities())
    End Sub

    <Fact>
    Public Sub Lists_RefuseUserWithoutMainRight8()
        ' The eight digits set main rights 0 to 7 and leave right 8 at 0, so every list is
        ' refused. This happens even though time-entry rights 4 and 22 are 1.
        Dim db = Restricted("11111111", "1000111111111111111111111")
        Assert.Equal("No Permission to Record Time", db.GetProjects())
        Assert.Equal("No Permission to Record Time", db.GetEmployees())
        Assert.Equal("No Permission to Record Time", db.GetActivities())
    End Sub
End Class
