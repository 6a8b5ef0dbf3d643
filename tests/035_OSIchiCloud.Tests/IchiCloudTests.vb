<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Ichimoku library run as the host runs it (stubs/Host), on swinging bars made here: closes
''' 116 down 2 a bar to 100 (rec 8), up 2 to 128 (rec 22), down 2.5 to 108 (rec 30), up 2 to 132
''' (rec 42), down 2 to 112 (rec 52), up 2 to 136 (rec 64), down 2 to 116 (rec 74), up 2 to 140
''' (rec 86); each bar opens at the last close and reaches half a point past its open and close.
''' </summary>
Public Class IchiCloudTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSIchiCloudTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim aSwings(,) As Single = {{9, -2}, {14, 2}, {8, -2.5F}, {12, 2}, {10, -2}, {12, 2}, {10, -2}, {12, 2}}
        Dim fClose As Single = 118
        Dim fOpen As Single
        Dim nRec As Integer
        For nSwing As Integer = 0 To aSwings.GetUpperBound(0)
            For nBar As Integer = 1 To CInt(aSwings(nSwing, 0))
                fOpen = fClose
                fClose += aSwings(nSwing, 1)
                oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},1000",
                                         New Date(2020, 1, 1).AddDays(nRec), fOpen, Math.Max(fOpen, fClose) + 0.5, Math.Min(fOpen, fClose) - 0.5, fClose))
                nRec += 1
            Next
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' One row per job. Conversion line (9) on rec 30: highest high 128.5 (rec 22) and lowest low
    ''' 107.5 (rec 30) give 118. Lagging span (26) on rec 30: the close of rec 56, 120. Cross system:
    ''' the conversion line 114.25 over the base line 114 on rec 34 falls to 113 under 115 on rec 35.
    ''' Trailing stop (1 ATR of 3, close through): the first down bar (rec 23, close 125.5) sets
    ''' 122.5, broken by the close of 120.5 on rec 25.
    ''' </summary>
    <Theory>
    <InlineData("CConversionLine", "  2020-01-31  118" & vbLf)>
    <InlineData("CBaseLine", "  2020-02-04  114" & vbLf & "  2020-02-05  115" & vbLf)>
    <InlineData("CLaggingSpan", "  2020-01-31  120" & vbLf)>
    <InlineData("CIchiCloud", "  2020-02-26  116  114" & vbLf)>
    <InlineData("CSystemCBCross", "  2020-02-05  rec   35  enuSignalsShort" & vbLf & "  2020-02-10  rec   40  enuSignalsLong" & vbLf)>
    <InlineData("CSystemCouldBounce", "warm-up: 52 bars, signals from rec 52 on" & vbLf & "CreateSignals: 0 signals" & vbLf)>
    <InlineData("CSystemRedCouldBounce", "CreateSignals: 0 signals" & vbLf)>
    <InlineData("CStopIchiCloud", "long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-26 (rec 25) at level 122.5 [enuStopUserDefined]")>
    Public Sub JobRunsThroughTheHost(ByVal sClass As String, ByVal sExpected As String)
        Assert.Contains(sExpected, HostRun(sClass))
    End Sub

    ''' <summary>
    ''' Optimization ranges run from the minimum to the maximum in steps of the increment.
    ''' </summary>
    <Fact>
    Public Sub OptimizationRangesStartAtTheMinimum()
        Dim oStop As New CStopIchiCloud()
        Assert.Equal(10.0F, oStop.ParameterMinValue(1))
        Assert.Equal(2.0F, oStop.ParameterIncrementValue(1))
        Dim oCross As New CSystemCBCross()
        Assert.Equal(1.0F, oCross.ParameterMinValue(1))
        Assert.Equal(2.0F, oCross.ParameterIncrementValue(1))
    End Sub

End Class
