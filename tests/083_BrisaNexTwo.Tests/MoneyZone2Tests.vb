<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the library run as the host runs it (stubs/Host), on daily bars made here, one a
''' calendar day from 2020-01-01 (February starts on rec 31), each bar one point either side of its
''' close. January closes at 100 (to Jan 25, then 105 in the zone bars); February as each test says.
''' February's money zone, from January, runs 99..101 for the system bars.
''' </summary>
Public Class MoneyZone2Tests

    ''' <summary>
    ''' Zone bars (Jan-Mar): 105 from Jan 26, 120 to Feb 19, 95 from Feb 20, 100 in March. System
    ''' bars (Jan-Feb): January at 100, then the given February closes.
    ''' </summary>
    Private Shared Function MakeBars(ByVal sName As String, ByVal anFeb() As Integer) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "BrisaNexTwoTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDay As Date, nClose As Integer
        For i As Integer = 0 To If(anFeb Is Nothing, 90, 59)
            dDay = New Date(2020, 1, 1).AddDays(i)
            If anFeb IsNot Nothing Then
                nClose = If(dDay.Month = 1, 100, anFeb(Math.Min(dDay.Day, anFeb.Length) - 1))
            Else
                nClose = If(dDay.Month = 1, If(dDay.Day >= 26, 105, 100), If(dDay.Month = 2, If(dDay.Day < 20, 120, 95), 100))
            End If
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, nClose, nClose + 1, nClose - 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndItsParameters()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+BrisaNexTwo.CSystemsLib\s+ID 235, ""Money Zone 2""", sOut)
        Assert.Matches("""Money Zone 2 Bounce System"" \(MZ2-V\)\s+Size = 1\s+Unit = 1\s+Lookback EOD \(days\) = 20\s+Lookback RT \(days\) = 1\s+Boundary = 0", sOut)
        Assert.Matches("stop\s+BrisaNexTwo.CMZFixedProfitStop", sOut)
    End Sub

    ''' <summary>
    ''' Default boundary on daily bars is the month (February's zone 99..105 from January); weekly
    ''' steps each Saturday after a Friday (Feb 8 takes the 120 week: 121); quarterly has no
    ''' boundary in January-March.
    ''' </summary>
    <Fact>
    Public Sub MoneyZoneStepsOnTheChosenBoundary()
        Dim sBars As String = MakeBars("zone", Nothing)
        Assert.Matches("2020-01-31  0\s+2020-02-01  105\s", Run("CMoneyZone", sBars))
        Assert.Matches("2020-02-07  105\s+2020-02-08  121\s", Run("CMoneyZone", sBars, "Boundary=1"))
        Assert.DoesNotMatch("  20\d\d-\d\d-\d\d  [1-9]", Run("CMoneyZone", sBars, "Boundary=3"))
    End Sub

    ''' <summary>
    ''' Value line (point of control) and volume at price per month, and the developing point of
    ''' control (119 through February, on the 120 bars).
    ''' </summary>
    <Fact>
    Public Sub ValueLineVolumeAtPriceAndDevelopingVolumeAtPrice()
        Dim sBars As String = MakeBars("zone", Nothing)
        Assert.Matches("2020-03-01  96\s", Run("CValueLine", sBars))
        Dim sOut As String = Run("CVolumeAtPrice", sBars)
        Assert.Matches("2020-02-01  99\s", sOut)
        Assert.Contains("PlotPriceLine rec 60 at 95 to rec 75 at 95", sOut)
        Assert.Matches("2020-02-01  0\s+2020-02-02  119\s", Run("CDevelopingVolumeAtPrice", sBars))
    End Sub

    ''' <summary>
    ''' Bounce (long on the upper zone 101): price up at 113 (past the anchor, 3 ATRs over 101) dips
    ''' on Feb 6 through the ARM (101 + 1 ATR) and closes Feb 7 at 111, over the trigger 108.02
    ''' (101 + 2 ATRs) without touching the cushion 97.49: long on Feb 7.
    ''' </summary>
    <Fact>
    Public Sub BounceBuysTheBounceOffTheZone()
        Dim sOut As String = Run("CSystemMZBounce", MakeBars("bounce", {113, 113, 113, 113, 113, 104, 111, 112}))
        Assert.Matches("CreateSignals: 1 signals\s+2020-02-07  rec   37  enuSignalsLong", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 36 at 108.0172 to rec 37 at 108.0172", sOut)
    End Sub

    ''' <summary>
    ''' Breakout (long through the upper zone 101): price down at 89 (past the anchor under the zone)
    ''' rises on Feb 6 through the ARM (101 - 1 ATR) and closes Feb 7 at 110, over the trigger 107.98;
    ''' the bounce system takes nothing from these bars.
    ''' </summary>
    <Fact>
    Public Sub Breakout2BuysTheBreakThroughTheZone()
        Dim sBars As String = MakeBars("breakout", {89, 89, 89, 89, 89, 99, 110})
        Assert.Matches("CreateSignals: 1 signals\s+2020-02-07  rec   37  enuSignalsLong", Run("CSystemMZBreakout2", sBars))
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemMZBounce", sBars))
    End Sub

    ''' <summary>
    ''' Reversal (short under the upper zone 101): price down at 89 rises on Feb 6 to the ARM (101 - 1
    ''' ATR), its first reach there, and closes Feb 7 at 91, under the trigger 94.22 (101 - 2 ATRs),
    ''' without going over the cushion 104.39: short on Feb 7.
    ''' </summary>
    <Fact>
    Public Sub Reversal2SellsTheTurnUnderTheZone()
        Dim sOut As String = Run("CSystemMZReversal2", MakeBars("reversal", {89, 89, 89, 89, 89, 98, 91}))
        Assert.Matches("CreateSignals: 1 signals\s+2020-02-07  rec   37  enuSignalsShort", sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 36 at 94.219 to rec 37 at 94.219", sOut)
    End Sub

    ''' <summary>
    ''' The stops on weekly zones: loss stop 1 holds
    ''' a long from Jan 21 at 97 until the Feb 20 drop; loss stop 2 stops the Jan 27 long at 98.6 (the
    ''' week's zone high 101 less an ATR) on Feb 20; the profit stop closes the Jan 26 short on Feb 20
    ''' with its own exit code.
    ''' </summary>
    <Fact>
    Public Sub StopsExitAtTheZoneLevels()
        Dim sBars As String = MakeBars("zone", Nothing)
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 100: exit 2020-02-20 (rec 50) at level 97 [enuStopFixedLoss]", Run("CMZFixedLossStop", sBars, "Boundary=1"))
        Assert.Contains("long  entry 2020-01-27 (rec 26) at 105: exit 2020-02-20 (rec 50) at level 98.6 [enuStopFixedLoss]", Run("CMZFixedLossStop2", sBars, "Boundary=1"))
        Assert.Contains("short entry 2020-01-26 (rec 25) at 105: exit 2020-02-20 (rec 50) at level 0 [enuStopFixedProfit]", Run("CMZFixedProfitStop", sBars, "Boundary=1"))
    End Sub

End Class
