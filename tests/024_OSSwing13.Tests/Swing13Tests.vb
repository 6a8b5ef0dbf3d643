<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Swing-13 library run as the host runs it (stubs/Host), on bars made here: a zig-zag of 40
''' bars, down 2 a bar from 100 to 60 (rec 20), up 2 a bar to 100 (rec 40), and again; each bar
''' spans half a point either side of its close.
''' </summary>
Public Class Swing13Tests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSSwing13Tests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim nClose As Integer
        For i As Integer = 0 To 119
            nClose = If(i Mod 40 <= 20, 100 - 2 * (i Mod 40), 60 + 2 * (i Mod 40 - 20))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), nClose, nClose + 0.5, nClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub SystemSignalsWhenTheRateOfChangeTurnsBeyondNine()
        Dim sOut As String = Run("CSystemSwing13")
        ' The 6-bar rate of change starts at -12 (rec 6), already below -9, so nothing is armed for
        ' the first turn up (rec 21). It rises through 9 on rec 25 and turns down from 20 on rec 27;
        ' that sell arms the buy at the next turn up from under -9 (rec 61).
        Assert.Contains("CreateSignals: 5 signals", sOut)
        Assert.Contains("rec   27  enuSignalsShort", sOut)
        Assert.Contains("rec   61  enuSignalsLong", sOut)
        Assert.Contains("rec   67  enuSignalsShort", sOut)
        Assert.Contains("PlotFullIndicator recs 6..119", sOut)
        Assert.Contains("2020-01-07  -12" & vbLf, sOut.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub StopExitsWhenTheCloseCrossesTheFiveBarAverage()
        Dim sOut As String = Run("CStopSwing13")
        ' Long at the low of 60 (rec 20): 64 on rec 22 is over the average of 64, 62, 60, 62, 64.
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 60: exit 2020-01-23 (rec 22)", sOut)
        ' Short from rec 23: 96 on rec 42 is under the average of 96, 98, 100, 98, 96.
        Assert.Contains("short entry 2020-01-24 (rec 23) at 66: exit 2020-02-12 (rec 42)", sOut)
    End Sub

    <Fact>
    Public Sub SignalsFromALaterStartSkipTheRateOfChangeLeadIn()
        ' From rec 50 the first rate of change is -15 (rec 56): no crossing below -9 is seen, so the
        ' turn up at rec 61 buys nothing; the first signal is the sell at rec 67.
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(MakeBars())
        Dim oSignals As New OSUtility.CSignals()
        Call New CSystemSwing13().CreateSignals(50, oDP.NumRec - 1, oDP, oSignals, New OSIndi.CIndicatorLib())
        Assert.Equal(3, oSignals.NumberOfSignals)
        Assert.Equal(67, oSignals.ArrRecordNumbers(0))
        Assert.Equal(EldeLin.enuSignals.enuSignalsShort, oSignals.ArrSignals(0))
    End Sub

End Class
