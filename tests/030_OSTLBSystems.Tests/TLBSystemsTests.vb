<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each TLB system run as the host runs it (stubs/Host), on bars made here: five teeth of 10 bars
''' from 100 up to falling peaks (130, 126 ... 114, on records 5, 15 ... 45) and back, then a climb of
''' 3 a bar to 142 (records 50-64); five teeth from 142 down to rising troughs (110, 116 ... 134, on
''' records 70, 80 ... 110) and back, then a fall of 3 a bar. Each bar opens at the prior close and
''' spans half a point past both; volume 10 unless given. So the peaks make a falling resistance
''' line that the climb breaks upward, and the troughs a rising support line that the fall breaks
''' downward.
''' </summary>
Public Class TLBSystemsTests

    Private Shared Function MakeBars(Optional ByVal nVolume As Integer = 10) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSTLBSystemsTests.bars.csv")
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
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{4:0.00},{5}",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, Math.Max(fOpen, afClose(i)) + 0.5, Math.Min(fOpen, afClose(i)) - 0.5, afClose(i), nVolume))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' Host.exe run of a system on the bars above. The first parameter (the indicator's length) is
    ''' set by the name the indicator gives it.
    ''' </summary>
    Private Shared Function Run(ByVal oSystem As EldeLin.CSystemBase, ByVal fLength As Single, ByVal ParamArray asParams() As String) As String
        Dim sLength As String = oSystem.ParameterName(0) & "=" & fLength.ToString(Globalization.CultureInfo.InvariantCulture)
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, oSystem.GetType().Name, MakeBars(), sLength}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndTheTrendlineParametersOfEachSystem()
        Dim sOut As String = Host(0, "list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSTLBSystems.CSystemsLib\s+ID 229, ""TLB Systems 3""", sOut)
        Assert.Matches("""MA-Trendlines"" \(MA-TLB\)\s+.* = 20\s+Pivots Term = 7\s+Min Pivots on Trendline = 2\s+Short Above = 0\s+Long Below = 0\s+Type = 1", sOut)
        For Each sLabel As String In {"BEAR-TLB", "BULL-TLB", "LNREG-TLB", "VACC-TLB"}
            Assert.Contains("-Trendlines"" (" & sLabel & ")", sOut)
        Next
    End Sub

    <Fact>
    Public Sub MaSignalsReversalsAndBreaksOfBothLines()
        ' A one-bar simple average is the close itself.
        Dim sOut As String = Run(New CSystemMATLB(), 1, "Type=1")
        Assert.Contains("CreateSignals: 11 signals", sOut)
        Assert.Contains("rec   27  enuSignalsShort", sOut)   ' turned down at the falling resistance
        Assert.Contains("rec   54  enuSignalsLong", sOut)    ' the climb breaks it
        Assert.Contains("rec   81  enuSignalsLong", sOut)    ' turned up at the rising support
        Assert.Contains("rec  118  enuSignalsShort", sOut)   ' the fall breaks it
    End Sub

    <Fact>
    Public Sub LinearRegressionSignalsTheSameLinesLater()
        Dim sOut As String = Run(New CSystemLNREGTLB(), 5)
        Assert.Contains("CreateSignals: 21 signals", sOut)
        Assert.Contains("rec   28  enuSignalsShort", sOut)
        Assert.Contains("rec   54  enuSignalsLong", sOut)
        Assert.Contains("rec  118  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub BearPowerSignalsALongBreakBelowLongBelow()
        ' The falling line over the bear power peaks crosses zero and is broken upward at record
        ' 25, below Long Below 0.
        Dim sOut As String = Run(New CSystemBEARTLB(), 13)
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("2020-01-26  rec   25  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub LongBelowDropsBreaksWhoseLineIsAboveIt()
        ' The same line reads between -1 and 0 at record 25.
        Dim sOut As String = Run(New CSystemBEARTLB(), 13, "Long Below=-1")
        Assert.Contains("CreateSignals: 0 signals", sOut)
    End Sub

    <Fact>
    Public Sub BullPowerSignalsAShortBreakAboveShortAbove()
        Dim sOut As String = Run(New CSystemBULLTLB(), 13)
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("2020-04-28  rec  118  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub VolumeAccumulationSignalsBreaksOfLinesThatCrossZero()
        ' On a million a bar, the accumulation is a percentage of the period's volume. Records
        ' 15-24: one rise of 5.2 on a range of 6.2, five such falls, four rises of 4.4 on 5.4:
        ' 100 * (0.8387 - 4.1935 + 3.2593) / 10 = -0.9558.
        Dim sOut As String = Host(0, "run", GetType(CSystemsLib).Assembly.Location, "CSystemVACCTLB", MakeBars(1000000), "Periods=10")
        Assert.Contains("CreateSignals: 3 signals", sOut)
        Assert.Contains("2020-01-25  rec   24  enuSignalsLong", sOut)
        Assert.Contains("rec   90  enuSignalsShort", sOut)
        Assert.Contains("rec   92  enuSignalsShort", sOut)
        Assert.Contains("2020-01-25  -0.9558", sOut)
    End Sub

End Class
