''' <summary>
''' The money-zone stops at their default boundary, which on daily bars is the month: the host
''' builds the monthly trade calendar from the bars (stubs/Host). Bars one a calendar day from
''' 2020-01-01, a point either side of the close: 100 in January (105 from Jan 26), 120 to Feb 19,
''' 95 from Feb 20, 100 in March. February's zone, from January's bars, runs 99..101.
''' </summary>
Public Class HostBoundaryTests

    Private Shared Function Run(ByVal sClass As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "BrisaNexTwoTests.monthly.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 90
            Dim dDay As Date = New Date(2020, 1, 1).AddDays(i)
            Dim nClose As Integer = If(dDay.Month = 1, If(dDay.Day >= 26, 105, 100), If(dDay.Month = 2, If(dDay.Day < 20, 120, 95), 100))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, nClose, nClose + 1, nClose - 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' The long of Feb 2 at 120 holds until the drop to 95 on Feb 20 (low 94): stop 1 sits a
    ''' cushion under the zone's low 99, stop 2 just over its high 101.
    ''' </summary>
    <Fact>
    Public Sub LossStopsHoldTheLongUntilTheDropThroughTheZone()
        Assert.Contains("long  entry 2020-02-02 (rec 32) at 120: exit 2020-02-20 (rec 50) at level 95.39 [enuStopFixedLoss]", Run("CMZFixedLossStop"))
        Assert.Contains("long  entry 2020-02-02 (rec 32) at 120: exit 2020-02-20 (rec 50) at level 101.39 [enuStopFixedLoss]", Run("CMZFixedLossStop2"))
    End Sub

    ''' <summary>
    ''' The short of Feb 1 at 120 takes its profit at the zone (target 101.24) on the drop of Feb 20.
    ''' </summary>
    <Fact>
    Public Sub ProfitStopTakesTheShortAtTheZone()
        Assert.Contains("short entry 2020-02-01 (rec 31) at 120: exit 2020-02-20 (rec 50) at level 0 [enuStopFixedProfit], target 101.24", Run("CMZFixedProfitStop"))
    End Sub

End Class
