Option Strict Off
Imports System.Data.OleDb

Namespace BQTimeEntry

    ''' <summary>
    ''' TimeEntry is a mutable record that the caller fills field by field. InsertTimeEntry then
    ''' sets its rates and writes it as one TimeEntry row, reporting the outcome through
    ''' ReturnMessage instead of throwing.
    ''' </summary>
    Public Class TimeEntry
        ''' <summary>
        ''' Only row 0 of each table is read, by SetRates and Insert. An empty table makes Rows(0)
        ''' throw, and InsertTimeEntry turns that into a False result with the exception's message.
        ''' </summary>
        Public ActivityTable, EmployeeTable, ProjectTable As DataTable
        Public Description As String = ""
        Public Memo As String = ""
        Public GeneralTimeEntry As GeneralTimeEntry
        Public GetCorrectRates As RatesForTimeEntry
        Public IGNORE_OTRatesFor_COMP_VAC_SICK_HOL, IsOverTime, Billable, ShowMemoOnInvoice, ShowMemoOnJournal As Boolean
        Public ExtraWork, Tax1, Tax2, Tax3, aHours, TEHours, BillRate, CostRate As Double
        Public StartTime, StopTime As String
        Public TEDate As DateTime
        Public IsApproved, ApprovalStatus As Integer
        Public ReturnMessage As String = ""

        'GetCorrectRates and GeneralTimeEntry work over their own connection, with SQL that both database types take.
        Public Sub New(ByVal po_Connection As OleDbConnection, ByVal pi_DataBaseType As DataBaseType)
        End Sub

        ''' <summary>
        ''' SetRates must run before Insert, so that the BillRate and CostRate written are the
        ''' employee's and not whatever the caller left there. For example, an employee row with
        ''' rates 120 and 80 is stored with 120 and 80.
        ''' </summary>
        Public Function InsertTimeEntry() As Boolean
            Try
                GetCorrectRates.SetRates(Me)
                GeneralTimeEntry.Insert(Me)
                ReturnMessage = "Time entry saved."
                Return True
            Catch exp As Exception
                ' Any failure, whether in the rate lookup, a missing row or the SQL, ends here. No
                ' exception leaves this method.
                ReturnMessage = exp.Message
                Return False
            End Try
        End Function
    End Class

    Public Class RatesForTimeEntry
        'The rates come from the employee's row, which the entry already holds.
        Public Sub New(ByVal po_Connection As OleDbConnection)
        End Sub

        Public Sub SetRates(ByVal po_Entry As TimeEntry)
            ' Both rates are overwritten from the first employee row. The Object-to-Double
            ' assignment relies on Option Strict Off, and a non-numeric or NULL value throws.
            Dim lo_Employee As DataRow = po_Entry.EmployeeTable.Rows(0)
            po_Entry.BillRate = lo_Employee("BillRate")
            po_Entry.CostRate = lo_Employee("CostRate")
        End Sub
    End Class

    Public Class GeneralTimeEntry
        ''' <summary>
        ''' Insert never opens this connection, so it must already be open when Insert runs.
        ''' </summary>
        Private ReadOnly mo_Connection As OleDbConnection

        Public Sub New(ByVal po_Connection As OleDbConnection)
            mo_Connection = po_Connection
        End Sub

        Public Sub Insert(ByVal e As TimeEntry)
            ' The 22 columns are matched to the 22 markers by position alone.
            Dim lo_Cmd As New OleDbCommand("INSERT INTO TimeEntry (EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, " &
                "Description, Memo, Billable, IsOverTime, ExtraWork, Tax1, Tax2, Tax3, BillRate, CostRate, StartTime, StopTime, " &
                "ShowMemoOnInvoice, ShowMemoOnJournal, IsApproved, ApprovalStatus) " &
                "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?);", mo_Connection)
            ' This array must follow the column list exactly, because parameters bind by order and
            ' their names are ignored. A new column needs a value at the same index here.
            For Each lo_Value As Object In New Object() {e.EmployeeTable.Rows(0)("EmployeeID"), e.ProjectTable.Rows(0)("ProjectID"),
                    e.ActivityTable.Rows(0)("ActivityID"), e.TEDate, e.TEHours, e.aHours, e.Description, e.Memo, e.Billable, e.IsOverTime,
                    e.ExtraWork, e.Tax1, e.Tax2, e.Tax3, e.BillRate, e.CostRate, e.StartTime, e.StopTime,
                    e.ShowMemoOnInvoice, e.ShowMemoOnJournal, e.IsApproved, e.ApprovalStatus}
                lo_Cmd.Parameters.AddWithValue("?", lo_Value)
            Next
            lo_Cmd.ExecuteNonQuery()
        End Sub
    End Class

End Namespace
