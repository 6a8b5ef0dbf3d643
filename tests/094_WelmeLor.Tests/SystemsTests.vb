<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The systems of the library run as the host runs them (stubs/Host), on bars made here: flat at
''' 100 for 30 bars, up 1 a bar to 130 (rec 59), down 1 a bar to 90 (rec 99), up again to 120; every
''' bar spans half a point either side of its close. Expected records were worked out by hand.
''' </summary>
Public Class SystemsTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "WelmeLorTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 129
            fClose = If(i < 30, 100, If(i < 60, 100 + (i - 29), If(i < 100, 130 - (i - 59), 90 + (i - 99))))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Runs Host.exe with these arguments and returns what it printed; the exit code must be 0.
    ''' </summary>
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
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryAndEachSystemWithItsParameters()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+WelmeLor.CSystemsLib\s+ID 0, ""Fabrikam's Strategy Library""", sOut)
        Assert.Matches("system\s+WelmeLor.CSystemRSIC\s+""RSI Crossover"" \(RSIC\)\s+Periods = 14\s+Lower Level = 30\s+Upper Level = 70\s+line 1: RSI", sOut)
        Assert.Equal(72, Text.RegularExpressions.Regex.Matches(sOut, "(?m)^system ").Count)
    End Sub

    <Fact>
    Public Sub RsiCrossoverShortsAndBuysWhereTheRsiComesBackInsideItsLevels()
        ' Wilder RSI(14): 100 on the rise (the cross of 70 at rec 30 arms the short), 72.1 at rec 63,
        ' 66.5 at rec 64; 29.2 at rec 103, 34.3 at rec 104.
        Dim sOut As String = Run("CSystemRSIC")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   64  enuSignalsShort", sOut)
        Assert.Contains("rec  104  enuSignalsLong", sOut)
        Assert.Contains("PlotFullIndicator recs 13..129", sOut)
    End Sub

    <Fact>
    Public Sub RsiCrossoverNeedsMoreBarsThanItsPeriod()
        Dim sOut As String = Run("CSystemRSIC", "Periods=130")
        Assert.Contains("CreateSignals: 0 signals", sOut)
        Assert.Contains("(nothing plotted)", sOut)
    End Sub

    <Fact>
    Public Sub RocBandCrossSignalsWhereTheRocReentersTheBand()
        ' ROC(10) = 100 * (C - C[10]) / C[10]: 128 against 122 is 4.9 at rec 61 (from 6.6), 93
        ' against 97 is -4.1 at rec 102 (from -6.1).
        Dim sOut As String = Run("CSystemROCX", "Periods=10", "Level=5")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   61  enuSignalsShort", sOut)
        Assert.Contains("rec  102  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub FloorBreakFirstBuysWhereTheCloseCrossesR1OfThePreviousMonth()
        ' Sessions are months; February only opens, March only sets the range. April (H 111.5, L
        ' 89.5, C 111) gives P 104 and R1 2P - L = 118.5, crossed by May's close 119 at rec 128.
        Dim sOut As String = Run("CSystemFloorBreakFirst")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  128  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub FloorBreakFirstWithUsePercentNeedsTheCentralRangeToNarrowEnough()
        ' The central range (T - B) is 10 from March and 7 from April: 40% narrowing asks below 6.
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemFloorBreakFirst", "Use Percent=1", "Percent=40"))
        Assert.Contains("rec  128  enuSignalsLong", Run("CSystemFloorBreakFirst", "Use Percent=1", "Percent=20"))
    End Sub

    <Fact>
    Public Sub RsiDivergenceBuysOnAHigherRsiValleyAgainstALowerClose()
        ' The 25% zigzag of the RSI confirms the valley at rec 99 (RSI 4.6, close 90) on rec 100;
        ' the valley before it is rec 13 (RSI 0, close 100): RSI slope 4.6 / 86 = 0.05 up against a
        ' close slope of -0.12. The Threshold parameter is the RSI slope tolerance.
        Dim sOut As String = Run("CSystemRSID")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  100  enuSignalsLong", sOut)
        Assert.Contains("CreateSignals: 0 signals", Run("CSystemRSID", "Threshold=1"))
    End Sub

    ''' <summary>
    ''' Every other system the host can run on these bars gets through CreateSignals and CreatePlot.
    ''' </summary>
    <Theory>
    <InlineData("CSystemBOLT")>
    <InlineData("CSystemCCIC")>
    <InlineData("CSystemCCID")>
    <InlineData("CSystemCCIFP")>
    <InlineData("CSystemCCIP")>
    <InlineData("CSystemCHAD")>
    <InlineData("CSystemCHAP")>
    <InlineData("CSystemCNBH")>
    <InlineData("CSystemCNCA")>
    <InlineData("CSystemCNDS")>
    <InlineData("CSystemCNEL")>
    <InlineData("CSystemCNHAM")>
    <InlineData("CSystemCNHMR")>
    <InlineData("CSystemCNIHM")>
    <InlineData("CSystemCNKCK")>
    <InlineData("CSystemCNMES")>
    <InlineData("CSystemCNPL")>
    <InlineData("CSystemCNSSS")>
    <InlineData("CSystemCNTAS")>
    <InlineData("CSystemCNTI")>
    <InlineData("CSystemCNTM")>
    <InlineData("CSystemCNTO")>
    <InlineData("CSystemCNTSC")>
    <InlineData("CSystemDMI")>
    <InlineData("CSystemFloorBounce")>
    <InlineData("CSystemFloorBounceDaily")>
    <InlineData("CSystemFloorBreakCentral")>
    <InlineData("CSystemFloorBreakCentralDaily")>
    <InlineData("CSystemFloorBreakFirstDaily")>
    <InlineData("CSystemFloorBreakSecond")>
    <InlineData("CSystemFloorBreakSecondDaily")>
    <InlineData("CSystemGAPB")>
    <InlineData("CSystemGRPOP")>
    <InlineData("CSystemKBAND")>
    <InlineData("CSystemMACD")>
    <InlineData("CSystemMACM")>
    <InlineData("CSystemMFRB")>
    <InlineData("CSystemMFRC")>
    <InlineData("CSystemMFRD")>
    <InlineData("CSystemMOMP")>
    <InlineData("CSystemMV2C")>
    <InlineData("CSystemROCC")>
    <InlineData("CSystemROCD")>
    <InlineData("CSystemRSIP")>
    <InlineData("CSystemRWI")>
    <InlineData("CSystemSAR")>
    <InlineData("CSystemSTOC")>
    <InlineData("CSystemSTOD")>
    <InlineData("CSystemSTOM")>
    <InlineData("CSystemSTOP")>
    <InlineData("CSystemTLNBL")>
    <InlineData("CSystemTLNBM")>
    <InlineData("CSystemTLNBS")>
    <InlineData("CSystemTLNRL")>
    <InlineData("CSystemTLNRM")>
    <InlineData("CSystemTLNRS")>
    <InlineData("CSystemTRXD")>
    <InlineData("CSystemTXMFP")>
    <InlineData("CSystemTXMP")>
    <InlineData("CSystemVAPB")>
    <InlineData("CSystemVAPD2")>
    <InlineData("CSystemVAPTB2")>
    <InlineData("CSystemVOLC")>
    <InlineData("CSystemVOLT")>
    <InlineData("CSystemVTYB")>
    <InlineData("CSystemWLRC")>
    <InlineData("CSystemWLRD")>
    <InlineData("CSystemWLRP")>
    Public Sub SystemRunsUnderTheHost(ByVal sClass As String)
        Dim sOut As String = Run(sClass)
        Assert.Matches("CreateSignals: \d+ signals", sOut)
        Assert.Contains("CreatePlot:", sOut)
    End Sub

End Class
