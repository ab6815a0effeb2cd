Imports Xunit

Public Class TimeEntryTests
    Private Function Supervisor() As BQVistaGadget90.MyDatabase
        ' The last two Employee values, 120 and 80, are what the saved row's BillRate and CostRate
        ' are expected to hold.
        Reset("INSERT INTO Employee VALUES ('E1', 'Ann', 'Lee', 1, 120, 80); " &
              "INSERT INTO Project VALUES ('P1', 'Web'); INSERT INTO Activity VALUES ('A1', 'Design', true);")
        Return LoggedIn("SUPERVISOR", "secret")
    End Function

    <Fact>
    Public Sub SaveTimeEntry_WritesTheRowWithTheEmployeesRates()
        Assert.Equal("Time entry saved.", Supervisor().saveTimeEntry("12/15/2026", "2.5", "A1", "E1", "P1", "Design", "memo"))
        ' concat_ws joins the stored columns with | so that one string comparison checks them all.
        ' Hours given as "2.5" come back as 2.5.
        Assert.Equal("2026-12-15|2.5|E1|P1|A1|Design|memo|t|120|80", CStr(Scalar("SELECT concat_ws('|', TEDate::date, TEHours, " &
            "EmployeeID, ProjectID, ActivityID, Description, Memo, Billable, BillRate, CostRate) FROM TimeEntry")))
    End Sub

    <Fact>
    Public Sub SaveTimeEntry_RefusesZeroAndNegativeHours()
        Dim db = Supervisor()
        Assert.Equal("Zero hour Time Entry is not allowed.", db.saveTimeEntry("12/15/2026", "0", "A1", "E1", "P1", "", ""))
        Assert.Equal("Negative Time Entry is not allowed.", db.saveTimeEntry("12/15/2026", "-1", "A1", "E1", "P1", "", ""))
        ' Neither refused call writes a row. count(*) returns a 64-bit value, hence 0L.
        Assert.Equal(0L, Scalar("SELECT count(*) FROM TimeEntry"))
    End Sub

    <Fact>
    Public Sub Log_SavesTheStopwatchTimeDatedToday()
        ' Log's first three arguments, 1, 30 and 0, are saved as 1.5 hours, which is the value the
        ' lookup below filters on.
        Assert.Equal("Time entry saved.", CStr(Supervisor().Log(1, 30, 0, "P1", "E1", "A1", "Timer", "")))
        Assert.Equal(Today, CDate(Scalar("SELECT TEDate FROM TimeEntry WHERE TEHours = 1.5")))
    End Sub
End Class
