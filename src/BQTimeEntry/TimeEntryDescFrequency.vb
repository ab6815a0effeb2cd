Option Strict Off

Namespace BQTimeEntry
#Region "Enum Declaration"
    Public Enum CompTimeFrequency As Integer
        Daily = 0
        Weekly = 1
        BiWeekly = 2
        SemiMonthly = 3
        Monthly = 4
        Yearly = 5
    End Enum

    ''' <summary>
    ''' MSAccess is what saveTimeEntry picks when the data provider is JET; every other provider is
    ''' mapped to SQL.
    ''' </summary>
    Public Enum DataBaseType As Integer
        MSAccess = 0
        SQL = 1
        MSDE = 2
        Oracle = 3
    End Enum
#End Region

End Namespace
