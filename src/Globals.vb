Option Explicit On
Imports System.Data.OleDb

'State and data access that the gadget's calls share.
Public Module Globals

    ''' <summary>
    ''' These module fields are shared by every caller in the process, so one login's state is seen
    ''' by the next call. Each rights array holds 50 entries, indexed 0 to 49.
    ''' </summary>
    Public gs_UserID As String = ""
    Public gs_DataProvider As String
    Public cnGlobal As OleDbConnection
    Public gb_SecurityOn As Boolean
    Public gi_MainSec(49) As Integer
    Public gi_TimeEntrySec(49) As Integer

    Public Sub getBQConnectString(ByRef ps_ConnectString As String, ByRef ps_DataProvider As String)
        ps_ConnectString = My.Settings.ConnectString
        ps_DataProvider = My.Settings.DataProvider
        gs_DataProvider = ps_DataProvider
    End Sub

    ''' <summary>
    ''' The connection is created once and then reused, so later changes to the settings are not
    ''' picked up. Passing False only makes sure it exists, and Open is called only when it is not
    ''' already open.
    ''' </summary>
    Public Sub gp_cnGlobal(ByVal pb_Open As Boolean)
        If cnGlobal Is Nothing Then
            Dim ls_ConnectString As String = ""
            ' The provider comes back into a temporary and is dropped here; only gs_DataProvider
            ' keeps it.
            getBQConnectString(ls_ConnectString, "")
            cnGlobal = New OleDbConnection(ls_ConnectString)
        End If
        If pb_Open And cnGlobal.State <> ConnectionState.Open Then
            cnGlobal.Open()
        End If
    End Sub

    Public Function gf_ExecuteQueryScalar(ByVal ps_SQL As String, ByVal po_Connection As OleDbConnection, ByVal ParamArray po_Values() As Object) As Object
        Dim lo_Cmd As New OleDbCommand(ps_SQL, po_Connection)
        For Each lo_Value As Object In po_Values
            lo_Cmd.Parameters.AddWithValue("?", lo_Value)
        Next
        Return lo_Cmd.ExecuteScalar
    End Function

    ''' <summary>
    ''' On any error this returns Nothing instead of throwing, so callers must test for Nothing.
    ''' </summary>
    Public Function gf_GetDataTable(ByVal ps_SQL As String, ByVal po_Connection As OleDbConnection, ByVal ParamArray po_Values() As Object) As DataTable
        Try
            Dim lo_Table As New DataTable
            Dim lo_Cmd As New OleDbCommand(ps_SQL, po_Connection)
            For Each lo_Value As Object In po_Values
                lo_Cmd.Parameters.AddWithValue("?", lo_Value)
            Next
            Using lo_Reader = lo_Cmd.ExecuteReader
                lo_Table.Load(lo_Reader)
            End Using
            Return lo_Table
        Catch exp As Exception
            Return Nothing
        End Try
    End Function

    Public Function checkLogin(ByVal ps_UserID As String, ByVal ps_Password As String) As Boolean
        gp_cnGlobal(True)
        ' The ID and password must both match exactly, so comparison follows the database's rules,
        ' and the test shows "PW" failing against "pw". The shared connection is opened first, and
        ' the later security queries rely on that.
        Return gf_ExecuteQueryScalar("SELECT count(*) FROM Security WHERE UserID = ? AND Password = ?;", cnGlobal, ps_UserID, ps_Password) > 0
    End Function

    'The user's security profile; security is on where there is one.
    Public Function gf_getSecuritySettings(ByVal pi_Module As Integer, ByVal ps_UserID As String, ByRef ps_SecName As String, ByRef ps_DataProvider As String) As Boolean
        ' Concatenating with "" turns both a missing row and a NULL SecName into "". That is how
        ' the seeded SUPERVISOR row, with NULL SecName, gets security off.
        ps_SecName = "" & gf_ExecuteQueryScalar("SELECT SecName FROM Security WHERE UserID = ?;", cnGlobal, ps_UserID)
        gb_SecurityOn = ps_SecName <> ""
        Return gb_SecurityOn
    End Function

    'Settings holds a digit a right, 1 allowed, the first being right 0.
    Public Sub gp_SetModuleSettings(ByVal pi_Module As Integer, ByVal ps_SecName As String)
        Dim ls_Settings As String = "" & gf_ExecuteQueryScalar("SELECT Settings FROM SecuritySettings WHERE SecName = ? AND ModuleID = ?;", cnGlobal, ps_SecName, pi_Module)
        Dim li_Sec(49) As Integer
        ' Character i becomes right i, and non-digits give 0. For example, "000000001" sets only
        ' right 8. Characters past the fiftieth are ignored, and a shorter string leaves the
        ' remaining rights at 0.
        For i As Integer = 0 To Math.Min(ls_Settings.Length, li_Sec.Length) - 1
            li_Sec(i) = Val(ls_Settings.Chars(i))
        Next
        ' Only modules 0 and 8 are kept; for any other module the result is discarded. The array
        ' is replaced as a whole, so the earlier rights are not merged into it.
        If pi_Module = 0 Then gi_MainSec = li_Sec
        If pi_Module = 8 Then gi_TimeEntrySec = li_Sec
    End Sub

End Module
