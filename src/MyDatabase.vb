Option Explicit On
Imports BQVistaGadget90.BQTimeEntry
Imports System.Data.OleDb
Imports Jayrock.Json

''' <summary>
''' Serves login, the project, employee and activity pick lists, and time-entry saving over the
''' shared connection cnGlobal. Login has to run first, because the other methods read gs_UserID and
''' the security arrays that Login's settings calls load.
''' </summary>
Public Class MyDatabase

    ''' <summary>
    ''' Set True only after a successful password check in Login. Nothing here sets it back to
    ''' False, Logout included.
    ''' </summary>
    Public IsLoggedIn As Boolean = False

    Public Function Login(ByVal pUserID As String, _
                  ByVal pPassword As String) As String
        Dim DataProvider As String = ""
        Dim ConnectionString As String = ""
        ' DataProvider is filled here and later handed to gf_getSecuritySettings for module 0.
        getBQConnectString(ConnectionString, DataProvider)
        Dim lsLogin As String = ""
        Try
            If pUserID = String.Empty Then
                lsLogin = "User ID cannot be blank."
            Else
                'check if user is supervisor
                If (Not pUserID.Trim.ToUpper = "SUPERVISOR") Then
                    gp_cnGlobal(True)
                    'check if user is bq user
                    Dim li_BQuser As Integer
                    ' For a MYSQL provider no query runs, so li_BQuser keeps its default 0 and the
                    ' login is refused just below.
                    If UCase(gs_DataProvider) = "MYSQL" Then
                    Else
                        Dim vSQL As String
                        vSQL = "SELECT count(EmployeeID) FROM Employee WHERE employeeID=?"
                        vSQL = vSQL & " And BQUser <> 0;"
                        Dim vCmd As OleDbCommand
                        vCmd = New OleDbCommand(vSQL, cnGlobal)
                        vCmd.Parameters.AddWithValue("@EmployeeID", pUserID.Trim())
                        ' With Option Strict Off, the scalar count is converted implicitly to
                        ' Integer.
                        li_BQuser = vCmd.ExecuteScalar
                    End If

                    If li_BQuser = 0 Then
                        lsLogin = "Employee not marked as VelroVio user. Login denied."
                        Return lsLogin
                    End If
                End If


                ' Saved so the previous user ID can be put back when the password check fails.
                Dim currentgs_UserId As String = gs_UserID
                gs_UserID = pUserID.Trim

                Try
                    'Get EmployeeID as UserID
                    If Not gs_UserID.ToUpper = "SUPERVISOR" Then
                        ' Replaces the typed ID with the stored EmployeeID. Any exception is
                        ' swallowed, which leaves gs_UserID as the trimmed input.
                        gs_UserID = gf_ExecuteQueryScalar("SELECT EmployeeID from Employee WHERE EmployeeID = '" + Replace(pUserID.Trim, "'", "''") + "';", cnGlobal)
                    Else
                        gs_UserID = "SUPERVISOR"
                    End If
                Catch exp As Exception
                End Try

                ' Uses the trimmed typed ID, not the looked-up gs_UserID.
                Dim lb_Login As Boolean = checkLogin(pUserID.Trim, pPassword.Trim)

                If lb_Login = True Then
                    Dim ls_SecName As String = ""
                    ' Loads security for module 0 and then module 8. Module 8 is the slot of
                    ' gi_MainSec that the list methods check. ls_SecName and DataProvider are
                    ' reset to empty before the second call.
                    gf_getSecuritySettings(0, gs_UserID, ls_SecName, DataProvider)
                    gp_SetModuleSettings(0, ls_SecName)
                    ls_SecName = ""
                    DataProvider = ""
                    gf_getSecuritySettings(8, gs_UserID, ls_SecName, DataProvider)
                    gp_SetModuleSettings(8, ls_SecName)
                    IsLoggedIn = True
                    ' An empty string tells the caller the login succeeded; every other return
                    ' value is a message.
                    lsLogin = String.Empty
                Else
                    gs_UserID = currentgs_UserId
                    lsLogin = "Incorrect Logon Parameters"
                End If
            End If
        Catch exp As Exception
            ' Covers any exception, such as a failed query. If it occurs after gs_UserID was
            ' reassigned, that value is not restored.
            lsLogin = "Error Logging in."
        End Try
        Return lsLogin
    End Function

    ''' <summary>
    ''' Closes the shared connection only when it exists and is open. IsLoggedIn is left unchanged
    ''' and no value is returned.
    ''' </summary>
    Public Function Logout()
        If Not cnGlobal Is Nothing Then
            If cnGlobal.State = ConnectionState.Open Then
                cnGlobal.Close()
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes column 0 of each row as a JSON string array. The loop stops at Length - 2 because
    ''' callers size the array one slot larger than the row count. For example, 3 rows give a 4-slot
    ''' array, and indexes 0 to 2 are written while the trailing Nothing is skipped.
    ''' </summary>
    Public Shared Function ArrayToJSON(ByVal array As DataRow()) As String
        Dim JSONWriter As New JsonTextWriter()
        Dim i As Integer
        JSONWriter.WriteStartArray()
        For i = 0 To array.Length - 2
            JSONWriter.WriteString(array(i)(0))
        Next i
        JSONWriter.WriteEndArray()

        Return JSONWriter.ToString()
    End Function

    Public Function GetProjects() As String

        ' Each item reads "ID ; Name". The text is built by string + concatenation inside the SQL.
        Dim vSQL As String = "SELECT ProjectID + ' ; ' + ProjectName As ID FROM Project ORDER BY ProjectID;"
        Dim vParams As Object() = {}


        ' The security checks apply only to non-SUPERVISOR users while gb_SecurityOn is True. And
        ' does not short-circuit, so both sides are evaluated.
        If ((gs_UserID.ToUpper <> "SUPERVISOR") And gb_SecurityOn) Then
            'User does not have permission to log time
            If (gi_MainSec(8) = 0) Or (gi_TimeEntrySec(0) = 0) Then
                Return "No Permission to Record Time"
            End If
            ' When slot 22 of gi_TimeEntrySec is 0, the list is limited to projects linked to the
            ' user in EmployeeControl with ControlType 1.
            If (gi_TimeEntrySec(22) = 0) Then
                'user can see only projects they belong to
                vSQL = "SELECT ProjectID + ' ; ' + ProjectName As ID FROM Project "
                vSQL += "INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
                vSQL += "WHERE ControlType = 1 AND EmployeeControl.EmployeeID = ? "
                vSQL += "ORDER BY ProjectID;"
                ' Bound positionally to the single ? placeholder in the query.
                vParams = {gs_UserID}
            End If
        End If
        Dim dt As DataTable = gf_GetDataTable(vSQL, cnGlobal, vParams)
        If Not dt Is Nothing Then
            ' Dim array(n) gives n + 1 slots, so the last slot stays Nothing. ArrayToJSON relies
            ' on that extra slot and leaves it out.
            Dim array(dt.Rows.Count) As DataRow
            dt.Rows.CopyTo(array, 0)
            Return ArrayToJSON(array)
        Else
            ' gf_GetDataTable returning Nothing is reported as an empty JSON array.
            Return "[]"
        End If
    End Function

    Public Function GetEmployees() As String
        Dim vSQL As String = "SELECT EmployeeID + ' ; ' + EmpFName + ' ' + EmpLName as ID FROM Employee ORDER BY EmployeeID;"

        If ((gs_UserID.ToUpper <> "SUPERVISOR") And gb_SecurityOn) Then
            'User does not have permission to log time
            If (gi_MainSec(8) = 0) Or (gi_TimeEntrySec(0) = 0) Then
                Return "No Permission to Record Time"
            End If
            'If user cannot post for others, then they can record time only for themselves
            If (gi_TimeEntrySec(4) = 0) Then
                'user can record time only for themselves
                vSQL = "SELECT EmployeeID + ' ; ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                ' Single quotes are doubled so the ID stays inside the SQL string literal.
                vSQL = vSQL & "WHERE EmployeeID = '" & Replace(gs_UserID, "'", "''") & "';"
            End If
        End If

        ' No parameter array is passed, because any ID is already embedded in the SQL text.
        Dim dt As DataTable = gf_GetDataTable(vSQL, cnGlobal)
        If Not dt Is Nothing Then
            Dim array(dt.Rows.Count) As DataRow
            dt.Rows.CopyTo(array, 0)
            Return ArrayToJSON(array)
        Else
            Return "[]"
        End If

    End Function


    Public Function GetActivities() As String
        Dim vSQL As String = "SELECT ActivityID + ' ; ' + ActivityDescription as ID FROM Activity ORDER BY ActivityID;"
        Dim vParams As Object() = {}

        If ((gs_UserID.ToUpper <> "SUPERVISOR") And gb_SecurityOn) Then
            'User does not have permission to log time
            If (gi_MainSec(8) = 0) Or (gi_TimeEntrySec(0) = 0) Then
                Return "No Permission to Record Time"
            End If
            ' Same rule as for projects, but the EmployeeControl link uses ControlType 2.
            If (gi_TimeEntrySec(22) = 0) Then
                'user can see only activities they belong to
                vSQL = "SELECT ActivityID + ' ; ' + ActivityDescription as ID FROM Activity "
                vSQL += "INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Activity.ActivityID "
                vSQL += "WHERE ControlType = 2 AND EmployeeControl.EmployeeID = ? "
                vSQL += "ORDER BY ActivityID;"
                vParams = {gs_UserID}
            End If
        End If

        Dim dt As DataTable = gf_GetDataTable(vSQL, cnGlobal, vParams)
        If Not dt Is Nothing Then
            Dim array(dt.Rows.Count) As DataRow
            dt.Rows.CopyTo(array, 0)
            Return ArrayToJSON(array)
        Else
            Return "[]"
        End If

    End Function

    Public Function Log(ByVal hours As Integer, ByVal minutes As Integer, ByVal seconds As Integer, ByVal projectId As String, ByVal employeeId As String, ByVal activityId As String, ByVal description As String, ByVal pMemo As String)
        ' Converts the parts to decimal hours; for example, 1 h 30 min 36 s gives 1 + 0.5 + 0.01 =
        ' 1.51. The entry is dated today, and the Double is converted to String for pHours.
        ' Activity, employee and project are passed in the callee's order, not this method's
        ' order.
        Return saveTimeEntry(Today.ToShortDateString, hours + minutes / 60 + seconds / 3600, activityId, employeeId, projectId, description, pMemo)
    End Function

    Public Function saveTimeEntry(ByVal pDate As String, ByVal pHours As String, _
                                  ByVal pActivity As String, _
                                  ByVal pEmployee As String, _
                                  ByVal pProject As String, _
                                  ByVal pTEDescription As String, _
                                  ByVal pMemo As String, _
                                  Optional ByVal pStartTime As String = " 8:00 AM", _
                                  Optional ByVal pStopTime As String = " 8:00 AM") As String

        ' Validation messages return early. Past them, the result is whatever TimeEntry reports in
        ' ReturnMessage.
        saveTimeEntry = ""

        ' Never set True here, so the zero-hour check below always runs.
        Dim lbIsOvertime As Boolean = False

        If Not lbIsOvertime Then
            ' CType throws on a non-numeric pHours. Nothing here catches that exception, so it
            ' reaches the caller.
            If CType(pHours, Double) = 0 Then
                saveTimeEntry = "Zero hour Time Entry is not allowed."
                Return saveTimeEntry
            End If
        End If

        If CType(pHours, Double) < 0 Then
            saveTimeEntry = "Negative Time Entry is not allowed."
            Return saveTimeEntry
        End If

        Dim ltTimeEntry As BQTimeEntry.TimeEntry
        ' JET maps to MSAccess; any other provider is treated as SQL.
        If gs_DataProvider.ToUpper = "JET" Then
            ltTimeEntry = New TimeEntry(cnGlobal, DataBaseType.MSAccess)
        Else
            ltTimeEntry = New TimeEntry(cnGlobal, DataBaseType.SQL)
        End If
        ' Each table holds the rows matching the given ID, and is empty when the ID is unknown.
        ltTimeEntry.ActivityTable = gf_GetDataTable("Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", cnGlobal)
        ltTimeEntry.EmployeeTable = gf_GetDataTable("Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", cnGlobal)
        ltTimeEntry.ProjectTable = gf_GetDataTable("Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", cnGlobal)
        ltTimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True

        If pTEDescription <> String.Empty Then
            ' Keeps only the first 50 characters; for example, a 60-character description loses
            ' its last 10.
            If (pTEDescription.Length > 50) Then
                pTEDescription = pTEDescription.Substring(0, 50)
            End If
        End If
        ltTimeEntry.Description = pTEDescription

        ltTimeEntry.GeneralTimeEntry = New GeneralTimeEntry(cnGlobal)
        ltTimeEntry.GetCorrectRates = New RatesForTimeEntry(cnGlobal)
        ltTimeEntry.IsOverTime = False
        ltTimeEntry.ExtraWork = 0
        ' Billable is copied only when the activity row exists; otherwise TimeEntry keeps whatever
        ' Billable already holds.
        If ltTimeEntry.ActivityTable.Rows.Count > 0 Then
            ltTimeEntry.Billable = ltTimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
        End If
        ltTimeEntry.Tax1 = 0
        ltTimeEntry.Tax2 = 0
        ltTimeEntry.Tax3 = 0

        ' Both times default to " 8:00 AM", whose leading space separates it from the date. Start
        ' therefore equals stop unless the caller passes times. The date part is today, not pDate.
        ltTimeEntry.StartTime = Now.ToShortDateString & pStartTime
        ltTimeEntry.StopTime = Now.ToShortDateString & pStopTime

        ' An empty memo leaves TimeEntry's Memo untouched.
        If pMemo <> "" Then
            ltTimeEntry.Memo = pMemo
        End If


        ltTimeEntry.ShowMemoOnInvoice = True
        ltTimeEntry.ShowMemoOnJournal = False

        If pHours <> "" Then
            ltTimeEntry.aHours = CType(pHours, Double)

            ltTimeEntry.TEHours = CType(pHours, Double)
        End If

        ltTimeEntry.IsApproved = 0
        ' pDate is wrapped in # delimiters before conversion. Log supplies it from
        ' Today.ToShortDateString, in the current culture's short date format.
        ltTimeEntry.TEDate = CType("#" & pDate & "#", DateTime)

        ltTimeEntry.ApprovalStatus = 0

        ' After insertion, TimeEntry's ReturnMessage becomes this method's result.
        ltTimeEntry.InsertTimeEntry()
        saveTimeEntry = ltTimeEntry.ReturnMessage

        Return saveTimeEntry

    End Function

End Class
