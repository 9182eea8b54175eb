Public Class DateTimeUtility
    ''' <summary>
    ''' The last day of pDate's month, at midnight. For 2024-02-10 this is 2024-02-29.
    ''' </summary>
    Public Shared Function LastDayOfMonth(ByVal pDate As Date) As Date
        Return New Date(pDate.Year, pDate.Month, Date.DaysInMonth(pDate.Year, pDate.Month))
    End Function
End Class
