<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CTX-1 library run as the host runs it (stubs/Host), on bars made here.
''' </summary>
Public Class CTX1Tests

    ''' <summary>
    ''' Writes bars from their closes: each bar opens at the close before it and spans half a point
    ''' beyond its open and close; nWickRec, if given, gets a high 4 over its close.
    ''' </summary>
    Private Shared Function MakeBars(ByVal sName As String, ByVal afClose() As Single, Optional ByVal nWickRec As Integer = -1) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSCTX1Tests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fOpen As Single = afClose(0)
        For i As Integer = 0 To afClose.Length - 1
            Dim fHigh As Single = If(i = nWickRec, afClose(i) + 4, Math.Max(fOpen, afClose(i)) + 0.5F)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},1000",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, fHigh, Math.Min(fOpen, afClose(i)) - 0.5F, afClose(i)))
            fOpen = afClose(i)
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' Up 1 a bar from 100 to 219 (rec 119), down 8 a bar to 195 (rec 122), then up 1 a bar.
    ''' </summary>
    Private Shared Function DipCloses() As Single()
        Return Enumerable.Range(0, 140).Select(Function(i) CSng(If(i < 120, 100 + i, If(i < 123, 219 - 8 * (i - 119), 195 + (i - 122))))).ToArray()
    End Function

    <Fact>
    Public Sub SystemBuysTheCciTurnUpOfADipInAStrongTrend()
        ' The CCI(11) falls under -100 in the dip and turns up on rec 123; trend intensity is 100,
        ' no gaps, the low is far under the 5-bar high less the ATR; the close (196) must also sit a
        ' quarter of the 2-bar ATR under the high, which the 4-point wick gives.
        Dim sOut As String = Run("CSystemCTX1", MakeBars("dip", DipCloses(), 123))
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("2020-05-03  rec  123  enuSignalsLong", sOut)
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemCTX1", MakeBars("dipnowick", DipCloses())))
    End Sub

    <Fact>
    Public Sub StopExitsWhenTheTwoBarRsiLeavesThirtyToSeventy()
        ' Down 1 a bar to 80 (rec 20), up 1 a bar to 89 (rec 29), then down 1 a bar. The second bar
        ' up takes the 2-bar RSI to 75 (rec 22), the second bar down to 25 (rec 31). The bars lie in
        ' the past, so the exits do not hang on the time of day the test runs.
        Dim afClose() As Single = Enumerable.Range(0, 45).Select(Function(i) CSng(If(i <= 20, 100 - i, If(i <= 29, 80 + (i - 20), 89 - (i - 29))))).ToArray()
        Dim sOut As String = Run("CStopCTX1", MakeBars("rsi", afClose))
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 80: exit 2020-01-23 (rec 22)", sOut)
        Assert.Contains("short entry 2020-01-24 (rec 23) at 83: exit 2020-02-01 (rec 31)", sOut)
        Assert.Contains("[enuStopUserDefined]", sOut)
    End Sub

End Class
