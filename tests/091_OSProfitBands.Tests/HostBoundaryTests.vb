''' <summary>
''' VWAP at a boundary longer than the bars: the host builds the weekly trade calendar from the
''' daily bars (stubs/Host), so each week starts a new VWAP.
''' </summary>
Public Class HostBoundaryTests

    ''' <summary>
    ''' Weekday bars from Wed 2020-01-01: bar n closes at 100 + n a point either side (typical price
    ''' 100 + n) on a volume of 1000 (n + 1). The week of Jan 6 holds recs 3..7: VWAP 103 on Monday,
    ''' (103 x 4 + 104 x 5) / 9 = 103.5556 on Tuesday, 3160 / 30 = 105.3333 on Friday; Jan 13 starts
    ''' again at 108.
    ''' </summary>
    <Fact>
    Public Sub WeeklyVwapStartsAgainEachWeek()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSProfitBandsWeekly.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDay As New Date(2020, 1, 1)
        For n As Integer = 0 To 19
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},{4}", dDay, 100 + n, 101 + n, 99 + n, 1000 * (n + 1)))
            dDay = dDay.AddDays(If(dDay.DayOfWeek = DayOfWeek.Friday, 3, 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CVWAPIndicator).Assembly.Location, "CVWAPIndicator", sPath, "Boundary=2"}))
        Finally
            Console.SetOut(oOld)
        End Try
        Dim sOut As String = oOut.ToString().Replace(vbCr, "")
        Assert.Contains("  2020-01-06  103" & vbLf & "  2020-01-07  103.5556" & vbLf, sOut)
        Assert.Contains("  2020-01-10  105.3333" & vbLf & "  2020-01-13  108" & vbLf, sOut)
    End Sub

End Class
