<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The "TLB Systems" library (OSTLBSystems096.dll) run as the host runs it (stubs/Host), on the
''' bars of tests/030_OSTLBSystems.Tests: five teeth of 10 bars from 100 up to falling peaks (130,
''' 126 ... 114) and back, a climb of 3 a bar to 142 (records 50-64), five teeth from 142 down to
''' rising troughs (110, 116 ... 134) and back, then a fall of 3 a bar. Each bar opens at the prior
''' close and spans half a point past both; volume 10.
''' </summary>
Public Class TLBSystems096Tests

    Private Shared ReadOnly msLibrary As String = Path.Combine(Path.GetDirectoryName(GetType(TLBSystems096Tests).Assembly.Location), "OSTLBSystems096.dll")

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSTLBSystems096Tests.bars.csv")
        Dim afClose As New List(Of Single)
        Dim fPrev, fOpen As Single
        For Each fPeak As Single In {130, 126, 122, 118, 114}
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) 100 + (fPeak - 100) * i / 5))
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) fPeak - (fPeak - 100) * i / 5))
        Next
        afClose.AddRange(Enumerable.Range(0, 15).Select(Function(i) CSng(100 + 3 * i)))
        For Each fTrough As Single In {110, 116, 122, 128, 134}
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) 142 - (142 - fTrough) * i / 5))
            afClose.AddRange(Enumerable.Range(0, 5).Select(Function(i) fTrough + (142 - fTrough) * i / 5))
        Next
        afClose.AddRange(Enumerable.Range(0, 15).Select(Function(i) CSng(142 - 3 * i)))

        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        fPrev = afClose(0)
        For i As Integer = 0 To afClose.Count - 1
            fOpen = fPrev
            fPrev = afClose(i)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{4:0.00},10",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, Math.Max(fOpen, afClose(i)) + 0.5, Math.Min(fOpen, afClose(i)) - 0.5, afClose(i)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", msLibrary, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    ''' <summary>
    ''' Each system's parameters are its indicator's, then the two editable trendline ones, then
    ''' Short Above / Long Below; MACD has two indicator parameters, so its thresholds come fifth
    ''' and sixth.
    ''' </summary>
    <Fact>
    Public Sub ListShowsTheLibraryAndTheParametersOfEachSystem()
        Dim sOut As String = Host("list", msLibrary)
        Assert.Matches("library\s+OSTLBSystems.CSystemsLib\s+ID 207, ""TLB Systems""", sOut)
        Assert.Matches("""MACD-Trendlines"" \(MAC-TLB\)\s+Short Periods = 12\s+Long Periods = 26\s+Pivots Term = 7\s+Min Pivots on Trendline = 2\s+Short Above = 0\s+Long Below = 0", sOut)
        For Each sLabel As String In {"CCI-TLB", "DPO-TLB", "MOM-TLB", "STO-TLB", "UTO-TLB", "WIL-TLB", "TSF-TR"}
            Assert.Contains("(" & sLabel & ")", sOut)
        Next
    End Sub

    ''' <summary>
    ''' 14-bar momentum (100 x close / close 14 bars back) tops at 142 at the end of the climb
    ''' (rec 64) and its rising line breaks down at rec 67 (118.5); its troughs (93.2 on rec 70,
    ''' 85.4 on rec 79) make a falling line that it breaks upward at rec 81 (93.8).
    ''' </summary>
    <Fact>
    Public Sub MomentumSignalsBreaksOfItsOwnTrendlines()
        Dim sOut As String = Run("CSystemMOMTLB")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("2020-03-08  rec   67  enuSignalsShort", sOut)
        Assert.Contains("2020-03-22  rec   81  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Short Above and Long Below are read from the system's own slots: a short needs the broken
    ''' line above Short Above, so 500 drops it and leaves the long.
    ''' </summary>
    <Fact>
    Public Sub ShortAboveDropsBreaksOfLinesUnderIt()
        Dim sOut As String = Run("CSystemMOMTLB", "Short Above=500")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   81  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' The other oscillators on the same bars (CCI with both thresholds at its centre): the signal
    ''' count and the first signal. Williams %R runs from -100 to 0, centre -50 (its defaults): its
    ''' rising troughs (-69.0 on rec 100, -56.7 on rec 110) make a line near -48 on rec 117, which
    ''' the fall breaks (-72.2).
    ''' </summary>
    <Theory>
    <InlineData("CSystemCCITLB", 0, 0, 1, "rec   90  enuSignalsShort")>
    <InlineData("CSystemDPOTLB", 0, 0, 5, "rec   79  enuSignalsShort")>
    <InlineData("CSystemMACDTLB", 0, 0, 4, "rec   46  enuSignalsLong")>
    <InlineData("CSystemStochasticsTLB", 50, 50, 2, "rec   90  enuSignalsShort")>
    <InlineData("CSystemULTOTLB", 50, 50, 1, "rec   87  enuSignalsLong")>
    <InlineData("CSystemWILLRTLB", -50, -50, 1, "rec  117  enuSignalsShort")>
    Public Sub OscillatorSignalsBreaksOfItsTrendlines(ByVal sClass As String, ByVal nShortAbove As Integer, ByVal nLongBelow As Integer, ByVal nSignals As Integer, ByVal sFirst As String)
        Dim sOut As String = Run(sClass, "Short Above=" & nShortAbove, "Long Below=" & nLongBelow)
        Assert.Contains("CreateSignals: " & nSignals & " signals", sOut)
        Assert.Matches("CreateSignals: \d+ signals\s+\S+\s+" & sFirst, sOut)
    End Sub

    ''' <summary>
    ''' TSF-TR: the MACD (6/12) of the 14-bar forecast crossing its 3-bar average, kept only when
    ''' the forecast has passed the level of the previous opposite turn at least 15 bars back.
    ''' </summary>
    <Fact>
    Public Sub TsfReversalSignalsTurnsPastThePreviousOne()
        Dim sOut As String = Run("CSystemTSFTR")
        Assert.Contains("CreateSignals: 4 signals", sOut)
        Assert.Contains("2020-02-20  rec   50  enuSignalsShort", sOut)
        Assert.Contains("2020-03-17  rec   76  enuSignalsLong", sOut)
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemTSFTR", "Min. Bars Between Reversals=30"))
    End Sub

End Class
