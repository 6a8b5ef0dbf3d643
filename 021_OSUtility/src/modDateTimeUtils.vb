''' <summary>Weekday date arithmetic for the split and dividend history walks.</summary>
Public Module modDateTimeUtils
    ''' <summary>The next Monday-to-Friday date after dDate (Friday gives the next Monday).</summary>
    Public Function NextWeekdayDate(ByVal dDate As Date) As Date
        Dim dNext As Date = dDate.AddDays(1)
        Do While dNext.DayOfWeek = DayOfWeek.Saturday OrElse dNext.DayOfWeek = DayOfWeek.Sunday
            dNext = dNext.AddDays(1)
        Loop
        Return dNext
    End Function
End Module
