''' <summary>
''' The stops that need more of the host than one trade on daily bars: the pivot stops, which need
''' a pivot before the entry (the host tries the next bar where a trade finds no exit), and the
''' session boundary stop, which needs minute bars (the host reads a time column).
''' </summary>
Public Class HostChainTests

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CStops_FixedLoss).Assembly.Location, sClass, sBars}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' On the swinging bars of StopsTests the medium-term zig-zag knows no peak before rec 39: the
    ''' entries up to rec 38 find no exit. The short from rec 39 stops above the peak of rec 22 (high
    ''' 128.5) plus half an ATR, 129.8, first reached by the high of 130.5 on rec 41.
    ''' </summary>
    <Fact>
    Public Sub FixedLossPivotPointExitsOnceAPivotIsKnown()
        Dim sOut As String = Run("CStops_FixedLossPivotPoint", StopsTests.MakeBars())
        Assert.Contains("  long  entry 2020-01-21 (rec 20) at 124: no exit up to the last bar, level 0" & vbLf &
                        "  no exit either for the entries of recs 21..38, each the other way" & vbLf &
                        "  short entry 2020-02-09 (rec 39) at 126: exit 2020-02-11 (rec 41) at level 129.8 [enuStopLossPivot]" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Three swings of 8 bars up and 8 down a point a bar from 100 (peaks at high 108.5, valleys at
    ''' low 99.5), then a climb of 1.5 a bar from rec 48. The long from rec 41 aims at the last peak
    ''' plus the average swing of 9, less half an ATR of 1.5: 116.75, reached by the high of 117 on
    ''' rec 58 (close 116.5).
    ''' </summary>
    <Fact>
    Public Sub ProfitPivotPointReachesItsTargetOnTheClimb()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSStopsProfitPivot.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single = 100
        For nRec As Integer = 0 To 87
            fClose += If(nRec >= 48, 1.5F, If((nRec \ 8) Mod 2 = 0, 1, -1))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Assert.Contains("  long  entry 2020-02-11 (rec 41) at 106: exit 2020-02-28 (rec 58) at level 0 [enuStopProfitPivot], target 116.75" & vbLf, Run("CStops_ProfitPivotPoint", sPath))
    End Sub

    ''' <summary>
    ''' 5-minute bars 09:30..16:00 on Mon 2024-03-04 and Tue 03-05 (79 a day), closing 100 up 0.1 a
    ''' bar: with Minutes 5 each trade is closed at 15:55, five minutes before its session's close; the
    ''' next one opens at 16:00. The plot draws each closed trade's line at its exit bar, from the
    ''' entry's close to the exit's.
    ''' </summary>
    <Fact>
    Public Sub TimeBoundaryClosesBeforeTheSessionEnds()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSStopsMinutes.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Time,Open,High,Low,Close,Volume"}
        For nRec As Integer = 0 To 157
            Dim dBar As Date = New Date(2024, 3, 4 + nRec \ 79, 9, 30, 0).AddMinutes(5 * (nRec Mod 79))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{0:HH:mm},{1},{2},{3},{1},1000", dBar, 100 + nRec / 10, 101 + nRec / 10, 99 + nRec / 10))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim sOut As String = Run("CStops_TimeBoundary", sPath)
        Assert.Contains("  long  entry 2024-03-04 11:10 (rec 20) at 102: exit 2024-03-04 15:55 (rec 77) at level 0 [enuStopTimeBoundary]" & vbLf &
                        "  short entry 2024-03-04 16:00 (rec 78) at 107.8: exit 2024-03-05 15:55 (rec 156) at level 0 [enuStopTimeBoundary]" & vbLf, sOut)
        Assert.Contains("Plot:" & vbLf & "  PlotPriceMultiPolyLine rec 77 at 102 to rec 77 at 107.7" & vbLf &
                        "  PlotPriceMultiPolyLine rec 156 at 107.8 to rec 156 at 115.6" & vbLf, sOut)
    End Sub

End Class
