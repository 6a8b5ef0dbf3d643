<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The WaveTrader pivot stop run as the host runs a stop (stubs/Host: long from rec 20, then each
''' exit opens a trade the other way on the next bar), on bars made here. Every bar spans half a
''' point either side of its close, so with ATR Periods 2 the true range, and the ATR, is 1.5 once
''' the close moves 1 a bar. Expected levels were worked out by hand.
''' </summary>
Public Class WTPivotStopTests

    ''' <summary>
    ''' Writes bars whose closes start at 100 and move by the given steps, one per bar.
    ''' </summary>
    Private Shared Function MakeBars(ByVal sName As String, ByVal ParamArray anRuns() As Integer) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSWaveTraderTwoTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single = 100
        Dim nRec As Integer
        ' anRuns holds pairs: a step (+1 or -1) and the number of bars it lasts.
        For nRun As Integer = 0 To anRuns.Length - 1 Step 2
            For i As Integer = 1 To anRuns(nRun + 1)
                oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                         New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + 0.5, fClose - 0.5))
                fClose += anRuns(nRun)
                nRec += 1
            Next
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal nExpected As Integer, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, "CWTPivotStop", sBars}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub StopSitsOneAtrBeyondTheLastPivotBeforeEntry()
        ' Closes 100..110 (rec 10), down to 105 (rec 15), up to 115 (rec 25), down to 95 (rec 45),
        ' up to 110. Pivots start at rec 5 (2 * 2 + 1). The rise from the low of 104.5 at rec 15
        ' confirms it on rec 17 (close 107 > 105 + 1.5): the long from rec 20 stops at 104.5 - 1.5
        ' = 103 and the low of 102.5 on rec 37 touches it. The fall from the high of 115.5 at
        ' rec 25 confirms it on rec 27: the short from rec 38 stops at 115.5 + 1.5 = 117, never
        ' reached.
        Dim sOut As String = HostRun(0, MakeBars("zigzag", 1, 10, -1, 5, 1, 10, -1, 20, 1, 16), "ATR Periods=2")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 110: exit 2020-02-07 (rec 37) at level 103 [enuStopFixedLoss]", sOut)
        Assert.Contains("short entry 2020-02-08 (rec 38) at 102: no exit up to the last bar, level 117", sOut)
    End Sub

    <Fact>
    Public Sub LongWithNoLowPivotYetFallsBackToTwoPercentUnderEntry()
        ' Closes rise 100..130 (rec 30) with no pivot, then fall. The long from rec 20 (close 120)
        ' has no low pivot to stand on, so it takes 0.98 * 120 - 1.5 = 116.1, touched by the low
        ' of 115.5 on rec 44.
        Dim sOut As String = HostRun(0, MakeBars("rise", 1, 30, -1, 30), "ATR Periods=2")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-02-14 (rec 44) at level 116.1 [enuStopFixedLoss]", sOut)
    End Sub

    <Fact>
    Public Sub CalculateParamBackSolvesTheCushionInAtrs()
        ' On the zigzag bars the long from rec 20 stands on the low pivot 104.5 with an ATR of 1.5,
        ' so a stop at 100 is (104.5 - 100) / 1.5 = 3 ATRs of cushion.
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars("zigzag", 1, 10, -1, 5, 1, 10, -1, 20, 1, 16))
        Dim oStop As New CWTPivotStop()
        oStop.ParameterValue(1) = 2
        oStop.CalculateParam(110, 100, oDP, New OSIndi.CIndicatorLib(), 20, 60, True)
        Assert.Equal(3, oStop.ParameterValue(2), 3)
        Assert.False(oStop.ParamAdjustable(1))
        Assert.True(oStop(2))
    End Sub

End Class
