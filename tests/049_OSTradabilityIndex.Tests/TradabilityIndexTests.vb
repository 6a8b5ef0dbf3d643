<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Tradability Index run as the host runs an indicator (stubs/Host), on bars made here: closes
''' 100 + 15 sin(2 pi i / 40) to 2 decimals, each bar spanning 1 either side of its close.
''' </summary>
Public Class TradabilityIndexTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSTradabilityIndexTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Double
        For i As Integer = 0 To 119
            fClose = Math.Round(100 + 15 * Math.Sin(2 * Math.PI * i / 40), 2)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 1, fClose - 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal nExpected As Integer, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Host.Program.Main({"run", GetType(CTradabilityIndex).Assembly.Location, "CTradabilityIndex", MakeBars()}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub IndexScoresTheSwingsBeforeEachCrossOverTheLookback()
        ' The 10/20 averages cross on recs 20, 40 and 60. The cross of rec 40 (long) sums, for each
        ' bar from rec 0 (no valley yet) to the peak of rec 10, the % drop to the lowest low after it
        ' (1.1962 in all) and the % rise to the highest high (62.2155); rec 20 scores 0 (no pivots
        ' yet). Over 50 bars: sqrt((1.1962/50)^2 + (62.2155/50)^2) * pi / 2 crosses * 20 = 39.0984.
        ' Rec 60 (short, peak of rec 10 to valley of rec 30) adds 2.7768 and 313.6529: 157.4522.
        Dim sOut As String = Run(0, "Lookback Periods=50", "TI Level=30")
        Assert.Contains("one array for long and short", sOut)
        Assert.Contains("2020-02-18  0" & vbLf & "  2020-02-19  39.0984" & vbLf, sOut)
        Assert.Contains("2020-02-29  39.0984" & vbLf & "  2020-03-01  157.4522" & vbLf, sOut)
        ' Line and histogram both start at the lookback bar; the histogram keeps to the level below it.
        Assert.Contains("PlotFullIndicator recs 50..119" & vbLf & "    2020-02-20  39.0984" & vbLf, sOut)
        Assert.Contains("2020-02-19  30" & vbLf & "    2020-02-20  39.0984" & vbLf, sOut)
        Assert.Contains("PlotFullLine rec 0 at 30 to rec 119 at 30", sOut)
    End Sub

    <Fact>
    Public Sub ZeroLookbackDrawsNothing()
        Dim sOut As String = Run(0, "Lookback Periods=0")
        Assert.Contains("GetEntryFilterData: returned False", sOut)
        Assert.Contains("(nothing plotted)", sOut)
    End Sub

    <Fact>
    Public Sub ShortPeriodsMustBeUnderLongPeriods()
        Assert.Contains("Short Periods cannot equal or be greater than Long Periods.", Run(2, "Short Periods=20"))
    End Sub

End Class
