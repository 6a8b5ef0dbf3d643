''' <summary>
''' The Gap Trader's intraday jobs on 5-minute bars, as the host runs them (stubs/Host reads the time
''' column; a day's session runs from its first to its last bar). Two days, Mon 2024-03-04 and Tue
''' 03-05, 09:30 to 16:00 (79 bars a day, day 2 from rec 79); every bar spans half a point either
''' side of its close. Day 1 closes at 100 all day. Day 2 gaps up: in its first hour (09:30..10:25,
''' recs 79..90) the closes run 103 104 105 104 103 102 103 104 105 104 103 102, so the opening range
''' is 101.5..105.5; then 104 all day but for 105.8 (low 105.3) at 10:30 (rec 91) and 101.2 (high
''' 101.7) at 14:00 (rec 133).
''' </summary>
Public Class HostIntradayTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSGapTraderIntraday.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Time,Open,High,Low,Close,Volume"}
        Dim afWindow() As Single = {103, 104, 105, 104, 103, 102, 103, 104, 105, 104, 103, 102}
        For nRec As Integer = 0 To 157
            Dim k As Integer = nRec Mod 79
            Dim fClose As Single = 100
            If nRec >= 79 Then fClose = If(k < 12, afWindow(k), If(k = 12, 105.8F, If(k = 54, 101.2F, 104)))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{0:HH:mm},{1},{2},{3},{1},1000",
                                     New Date(2024, 3, 4 + nRec \ 79, 9, 30, 0).AddMinutes(5 * k), fClose, fClose + 0.5F, fClose - 0.5F))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCr, "")
    End Function

    ''' <summary>
    ''' The upper and lower lines follow the highs and lows of the first hour and hold from 10:30.
    ''' </summary>
    <Fact>
    Public Sub OpenRangeHoldsTheFirstHoursHighAndLow()
        Dim sUpper As String = Run("CIndicatorOpenRangeUpper", MakeBars())
        Assert.Contains("  2024-03-05 09:30  103.5" & vbLf & "  2024-03-05 09:35  104.5" & vbLf & "  2024-03-05 09:40  105.5" & vbLf, sUpper)
        Assert.Contains("  2024-03-05 16:00  105.5" & vbLf, sUpper)
        Dim sLower As String = Run("CIndicatorOpenRangeLower", MakeBars())
        Assert.Contains("  2024-03-05 09:50  102.5" & vbLf & "  2024-03-05 09:55  101.5" & vbLf, sLower)
        Assert.Contains("  2024-03-05 16:00  101.5" & vbLf, sLower)
    End Sub

    ''' <summary>
    ''' Gap Range buys the close over the range whose low is under it (rec 91) and sells the close
    ''' under the range whose high is over it (rec 133).
    ''' </summary>
    <Fact>
    Public Sub GapRangeTradesTheBreakOfTheOpeningRange()
        Dim sOut As String = Run("CSystemGapRange", MakeBars())
        Assert.Contains("CreateSignals: 2 signals" & vbLf &
                        "  2024-03-05 10:30  rec   91  enuSignalsLong" & vbLf &
                        "  2024-03-05 14:00  rec  133  enuSignalsShort" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' On day 2 the target is day 1's close at 16:00, 100: a short from 103 reaches it only if the
    ''' low comes down to 100, which day 2 never does; a long is over it at once.
    ''' </summary>
    <Fact>
    Public Sub GapFillTargetIsThePreviousSessionsClose()
        Dim sOut As String = Run("CStopGapFillTarget", MakeBars())
        Assert.Matches("entry 2024-03-05 09:30 \(rec 79\) at 103: (exit 2024-03-05 09:30 \(rec 79\) at level 0 \[enuStopFixedProfit\]|no exit up to the last bar, level 0), target 100" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Five days of 78 bars (09:35..16:00) with the volume 1000 + 10k on bar k of a day (mean 1385),
    ''' doubled on days 4 and 5. With Periods 2, day 1 is skipped (it may be partial), days 2 and 3
    ''' learn the profile, and the volume of days 4 and 5 over it is twice the mean on every bar:
    ''' 2770, up to the last bar, which has no full day after it.
    ''' </summary>
    <Fact>
    Public Sub AdjustedVolumeTakesOutTheTimeOfDayProfile()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSGapTraderVolume.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Time,Open,High,Low,Close,Volume"}
        For nRec As Integer = 0 To 5 * 78 - 1
            Dim k As Integer = nRec Mod 78
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{0:HH:mm},100,101,99,100,{1}",
                                     New Date(2024, 3, 4 + nRec \ 78, 9, 35, 0).AddMinutes(5 * k), (1000 + 10 * k) * If(nRec >= 3 * 78, 2, 1)))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim sOut As String = Run("CRTAdjustedVolume", sPath, "Periods=2")
        Assert.Contains("  2024-03-06 16:00  0" & vbLf & "  2024-03-07 09:35  2770" & vbLf, sOut)
        Assert.Contains("  2024-03-07 13:00  2770" & vbLf & "  2024-03-07 13:05  2770" & vbLf, sOut)
        Assert.Contains("  2024-03-08 15:55  2770" & vbLf & "  2024-03-08 16:00  0" & vbLf, sOut)
    End Sub

End Class
