' Script-language jobs of OSLanguage run the way the script wrappers run them: the run context is
' pushed with the host's bars (stubs/Host CBarsDP), the script functions are called, and the
' context is popped.
Public Class LanguageTests

    ' Week-day bars from Mon 2021-01-04, close = 100 + i (or a wave), high = close + 1, low = close - 1.
    Friend Shared Function MakeBars(Optional ByVal nBars As Integer = 30, Optional ByVal bWave As Boolean = False) As CBarsDP
        ' Every call writes the same TST39.csv in the temp folder, so each call replaces the bars
        ' of the last one. The file name is the symbol the run context reports, which is why the
        ' symbol assertion below expects "TST39".
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "TST39.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        ' The first bar falls on Monday 2021-01-04. With weekends skipped, 30 bars end on Friday
        ' 2021-02-12, so bar 29 is in month 2 and is the date the plot test looks for.
        Dim d As Date = #1/4/2021#
        For i As Integer = 0 To nBars - 1
            ' Weekend days are skipped before each bar is written, so every bar falls on a week
            ' day.
            While d.DayOfWeek = DayOfWeek.Saturday OrElse d.DayOfWeek = DayOfWeek.Sunday
                d = d.AddDays(1)
            End While
            ' Without the wave, bar i closes at 100 + i, so bar 29 closes at 129. The wave swings
            ' the close between 90 and 110, which the system test needs so that its system can
            ' signal both ways.
            Dim c As Single = If(bWave, CSng(100 + 10 * Math.Sin(i / 4.0)), 100 + i)
            ' The invariant culture keeps a dot as the decimal sign of the wave's fractional
            ' closes on any machine. The volume of 1000 + i is what the money-flow results depend
            ' on.
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},{5}", d, c, c + 1, c - 1, c, 1000 + i))
            d = d.AddDays(1)
        Next
        File.WriteAllLines(sPath, oLines)
        ' The bars are read back from the file just written, so the data provider sees them as the
        ' host would.
        Return CBarsDP.FromCsv(sPath)
    End Function

    ''' <summary>
    ''' Each test calls this first because the script modules keep shared state; the assembly runs
    ''' its test classes one at a time for the same reason.
    ''' </summary>
    Friend Shared Sub Start(ByVal oListener As TraceListener)
        _modMain._Initialize(oListener)
        ' The indicator functions compute through this library instance, which is set again on
        ' each start.
        _modIndicators._Initialize(New OSIndi.CIndicatorLib())
    End Sub

    <Fact>
    Public Sub RunContextNestsPerCall()
        Start(Nothing)
        Dim oOuter As CBarsDP = MakeBars()
        Dim oInner As CBarsDP = MakeBars()
        ' The contexts nest: each push hides the one before it until it is popped.
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oOuter)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oInner)
        Assert.Same(oInner, _modMain.SymbolData)
        _modMain._PopObjects()
        Assert.Same(oOuter, _modMain.SymbolData)
        ' EndRec is the index of the last bar, 29 for 30 bars.
        Assert.Equal(29, _modMain.EndRec)
        Assert.Equal("TST39", _modMain.Symbol)
        _modMain._PopObjects()
    End Sub

    <Fact>
    Public Sub SumAndAverageOfCloses()
        Start(Nothing)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        ' Both take the last 3 closes. At bar 2 that is 100 + 101 + 102 = 303. At bar 29 it is 127
        ' + 128 + 129 = 384, which averages to 128.
        Dim afSum() As Single = _modIndicators.Summation(3)
        Dim afAvg() As Single = _modIndicators.Average(3)
        _modMain._PopObjects()
        Assert.Equal(30, afSum.Length)
        Assert.Equal(303.0F, afSum(2))
        Assert.Equal(384.0F, afSum(29))
        Assert.Equal(128.0F, afAvg(29))
    End Sub

    <Fact>
    Public Sub MaximumAndMinimumOfAPeriodTakeHighsAndLows()
        Start(Nothing)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        ' Maximum reads the highs and Minimum the lows, not the closes.
        Dim afMax() As Single = _modIndicators.Maximum(3)
        Dim afMin() As Single = _modIndicators.Minimum(3)
        _modMain._PopObjects()
        ' Highest high of bars 27 to 29 (129 + 1), lowest low (127 - 1).
        Assert.Equal(130.0F, afMax(29))
        Assert.Equal(126.0F, afMin(29))
    End Sub

    <Fact>
    Public Sub MathFunctionsOnArrays()
        Start(Nothing)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        Dim a() As Single = {1.5F, -2.25F, 4.0F, 9.0F, 0.5F, 3.0F}
        ' 1.5 - 2.25 + 4 + 9 + 0.5 + 3 = 15.75 by the last element.
        Dim afCum() As Single = _modIndicators.CumulativeSum(a)
        Dim afMid() As Single = _modIndicators.MidPoint(a, 3)
        ' The fractional part keeps its sign, so -2.25 gives -0.25.
        Dim afFrac() As Single = _modIndicators.Fraction(a)
        _modMain._PopObjects()
        Assert.Equal(15.75F, afCum(5))
        ' (max + min) / 2 of 4, 9, 0.5
        Assert.Equal(4.75F, afMid(4))
        Assert.Equal(-0.25F, afFrac(1))
    End Sub

    <Fact>
    Public Sub BarDateFunctions()
        Start(Nothing)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        Dim afYear() As Single = _modIndicators.BarYear()
        Dim afMonth() As Single = _modIndicators.BarMonth()
        Dim afDow() As Single = _modIndicators.BarDayOfWeek()
        _modMain._PopObjects()
        Assert.Equal(2021.0F, afYear(0))
        Assert.Equal(2.0F, afMonth(29))
    End Sub

    <Fact>
    Public Sub DebugMsgGoesToTheListener()
        Dim oWriter As New StringWriter()
        Start(New TextWriterTraceListener(oWriter))
        ' The host's start makes the synchronising window the message is queued on.
        OSUtility.modUtility.InitError(Path.GetTempPath(), "039.log")
        _modMain.DebugMsg("hello from a script")
        ' DebugMsg queues the text on the window that InitError made. DoEvents handles that queue
        ' so the text reaches the writer before the assertion.
        Application.DoEvents()
        Assert.Contains("hello from a script", oWriter.ToString())
    End Sub

    ' The host creates plug-ins by class name (ProgID); here from the loaded assemblies.
    Friend Shared Function CreateByName(ByVal sProgId As String) As CPlottableBase
        For Each oAsm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            ' The search ignores case and returns Nothing rather than throwing, so the first
            ' loaded assembly that has the type wins.
            Dim oType As Type = oAsm.GetType(sProgId, False, True)
            If oType IsNot Nothing Then Return CType(Activator.CreateInstance(oType), CPlottableBase)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub PluginFunctionRunsTheNamedPlugin()
        Start(Nothing)
        ' Naming the type loads its assembly, so CreateByName can find it among the loaded
        ' assemblies.
        GC.KeepAlive(GetType(OSIndi.CIndMoneyFlow))
        ' Script functions create their plug-ins through this delegate, so the tests point it at
        ' the reflection lookup above.
        EldeLin.modMain.gdelCreatePlottable = AddressOf CreateByName
        Dim oIndicators As New SortedList From {{"Money Flow", "OSIndi.CIndMoneyFlow"}}
        ' InitSDK maps the display name the script function asks for to the class name that is
        ' handed to the delegate.
        Call New CLanguageLib().InitSDK(oIndicators, New SortedList(), New SortedList())
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        ' The failure flag is cleared first, so the flag read afterwards reflects only the MF
        ' call.
        _modMain._SetVBAFailure(False)
        Dim afMF() As Single = _modIndicators.MF(2)
        Dim bFailed As Boolean = _modMain._GetVBAFailure()
        _modMain._PopObjects()
        Assert.False(bFailed)
        ' (127 * 1027 + 128 * 1028) / 2
        Assert.Equal(131006.5F, afMF(29))
    End Sub

    ' Stands in for the host's fundamentals plug-in: each bar holds the number of the field asked for.
    Private Class CFundamentalField
        Inherits CIndicatorBase

        Public Sub New()
            InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
            InitializeDescription("Fundamental", "FUND", "The field asked for")
            ' Parameter 0 is the field number and parameter 1 the quarters back; their defaults
            ' are 1 and 0.
            InitializeParameters(2, New String() {"Field", "Quarters Ago"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {1, 0})
        End Sub

        Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
            ' Every bar holds the field parameter, so the output shows which field number the
            ' calling script function passed.
            afLongIndicator = Enumerable.Repeat(ParameterValue(0), oDP.NumRec).ToArray()
            Return True
        End Function

        Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        End Sub
    End Class

    <Fact>
    Public Sub EbitdaMarginAsksForTheEbitdaMarginField()
        Start(Nothing)
        EldeLin.modMain.gdelCreatePlottable = AddressOf CreateByName
        Call New CLanguageLib().InitSDK(New SortedList From {{"Fundamental", GetType(CFundamentalField).FullName}}, New SortedList(), New SortedList())
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        Dim afMargin() As Single = _modIndicators.EBITDAMargin()
        ' A quarters-back argument of 1 must leave the field unchanged, so the result still equals
        ' the margin field's number.
        Dim afMarginAgo() As Single = _modIndicators.EBITDAMargin(1)
        Dim afEbitda() As Single = _modIndicators.EarningsBeforeInterestTaxesDepreciationAndAmortization()
        _modMain._PopObjects()
        Assert.Equal(CSng(enuFundamentalHistoricalField.enuEBITDAMargin), afMargin(29))
        Assert.Equal(CSng(enuFundamentalHistoricalField.enuEBITDAMargin), afMarginAgo(29))
        Assert.Equal(CSng(enuFundamentalHistoricalField.enuOperatingIncomeBeforeDepreciation), afEbitda(29))
    End Sub

    <Fact>
    Public Sub PluginFunctionWithoutItsPluginGivesZerosAndFails()
        Start(Nothing)
        ' Empty lists mean MF finds no plug-in to create. It must still return one zero per bar
        ' and set the failure flag.
        Call New CLanguageLib().InitSDK(New SortedList(), New SortedList(), New SortedList())
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        _modMain._SetVBAFailure(False)
        Dim afMF() As Single = _modIndicators.MF(2)
        Dim bFailed As Boolean = _modMain._GetVBAFailure()
        _modMain._PopObjects()
        Assert.True(bFailed)
        Assert.Equal(30, afMF.Length)
        Assert.All(afMF, Sub(f) Assert.Equal(0.0F, f))
    End Sub

    <Fact>
    Public Sub OtherSymbolData()
        Start(Nothing)
        Dim oDP As CBarsDP = MakeBars()
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oDP)
        Dim afClose() As Single = _modMain.GetClose("TST39")
        ' A symbol with no data gives zeros, not an error.
        Dim afOther() As Single = _modMain.GetClose("NOSUCH")
        _modMain._PopObjects()
        Assert.Equal(oDP.ArrClose, afClose)
        Assert.All(afOther, Sub(f) Assert.Equal(0.0F, f))
    End Sub

    <Fact>
    Public Sub ScriptPlotIsDrawnOnThePlot()
        Start(Nothing)
        Dim oDP As CBarsDP = MakeBars()
        Dim oPlot As New CPlotRecorder()
        Dim oPlottable As New OSIndi.CIndMoneyFlow()
        ' This overload also hands over the plot and the plottable that script plots are drawn
        ' for.
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oDP, oPlot, Nothing, enuSignals.enuSignalsNone, -1, -1, 0, oPlottable, Nothing, Nothing)
        ' Plotting happens only while the flag is pushed. _PlotMultiple draws what Plot collected,
        ' so it has to run before the flag is popped.
        _modPlot.PushPlotFlag(True)
        _modPlot.Plot("Avg", _modIndicators.Average(3), Color.Red)
        _modPlot._PlotMultiple()
        _modPlot.PopPlotFlag()
        _modMain._PopObjects()
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        oPlot.Print(oDP)
        Console.SetOut(oOld)
        ' The 3-bar average on the last bar, 2021-02-12, is 128.
        Assert.Contains("2021-02-12  128", oOut.ToString())
    End Sub

    <Fact>
    Public Sub SystemScriptSignalsGoToTheSignalsList()
        Start(Nothing)
        Dim oDP As CBarsDP = MakeBars()
        Dim oSignals As New OSUtility.CSignals()
        ' A system script gets the signals list and the record range 0 to 29. Each assignment to
        ' Signal.Type below adds one signal at that record.
        _modMain._PushObjects(enumVBAScriptType.enuSystem, oDP, 0, 29, Nothing, oSignals, enuSignals.enuSignalsNone, 0, 29, 0, Nothing, Nothing)
        Signal.Type(5) = Signal.LongSignal
        Signal.Type(9) = Signal.ShortSignal
        _modMain._PopObjects()
        Assert.Equal(2, oSignals.NumberOfSignals)
        Assert.Equal(enuSignals.enuSignalsLong, oSignals.ArrSignals(0))
        ' The short signal went in second, at record 9.
        Assert.Equal(9, oSignals.ArrRecordNumbers(1))
    End Sub

    <Fact>
    Public Sub WrappedIndicatorGivesTheIndicatorsValues()
        Start(Nothing)
        Dim oDP As CBarsDP = MakeBars()
        Dim oMF As New OSIndi.CIndMoneyFlow()
        ' The period of 2 matches MF(2) above, so the wrapper must give the same 131006.5 on bar
        ' 29.
        oMF.ParameterValue(0) = 2
        oMF.SetSymbol("", "", "", enuSymbolType.enuSymbolTypeInvalid)
        Dim oWrapper As New CIndicatorWrapper(oMF)
        Dim afLong(), afShort() As Single
        Dim bSeparate As Boolean
        Assert.True(oWrapper.GetEntryFilterData(oDP, New OSIndi.CIndicatorLib(), afLong, afShort, bSeparate))
        Assert.Equal(131006.5F, afLong(29))
    End Sub

    <Fact>
    Public Sub SystemAsIndicatorMarksTheSystemsSignals()
        Start(Nothing)
        ' 200 wave bars give the RSI system room to cross its levels in both directions.
        Dim oDP As CBarsDP = MakeBars(200, True)
        EldeLin.modMain.gdelCreatePlottable = AddressOf CreateByName
        GC.KeepAlive(GetType(OSVelroniaRSI.CSystemVelroniaRSI))
        Dim oSystems As New SortedList From {{"C-RSI", "OSVelroniaRSI.CSystemVelroniaRSI"}}
        Call New CLanguageLib().InitSDK(New SortedList(), New SortedList(), oSystems)
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oDP)
        Dim afSys() As Single = _modIndicators.SystemAsIndicator("C-RSI", 3, 2, 100, 20, 80, 0, 0, 0)
        _modMain._PopObjects()
        ' The same system run the way the host runs it.
        Dim oSignals As New OSUtility.CSignals()
        Dim oSystem As New OSVelroniaRSI.CSystemVelroniaRSI()
        ' Running the system directly from bar 0 to the last bar gives the signals that
        ' SystemAsIndicator has to reproduce.
        oSystem.CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, New OSIndi.CIndicatorLib())
        Assert.True(oSignals.NumberOfSignals > 0)
        Dim afExpected(oDP.NumRec - 1) As Single
        For i As Integer = 0 To oSignals.NumberOfSignals - 1
            ' Each bar gets 1 for a long signal, -1 for a short one and 0 otherwise; a later
            ' signal on the same record replaces an earlier one.
            afExpected(oSignals.ArrRecordNumbers(i)) = If(oSignals.ArrSignals(i) = enuSignals.enuSignalsLong, 1, -1)
        Next
        Assert.Equal(afExpected, afSys)
    End Sub

    ' Stands in for a pattern system: keeps the parameters it last ran with.
    Private Class CPatternParameters
        Inherits CSystemBase

        ''' <summary>
        ''' The field is shared so the test can read the parameters after the instance created by
        ''' name has gone out of reach.
        ''' </summary>
        Public Shared afLastRun() As Single

        Public Sub New()
            ' Eleven float parameters, P1 to P11, all defaulting to 0.
            InitializeParameters(11, Enumerable.Range(1, 11).Select(Function(n) "P" & n).ToArray(), Enumerable.Repeat(enuParamType.enuParamTypeFloat, 11).ToArray(), New Single(10) {})
        End Sub

        Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
            ' The parameters are cloned so that later changes to them do not alter the recorded
            ' run.
            afLastRun = CType(ArrParameterValue.Clone(), Single())
        End Sub

        Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        End Sub
    End Class

    <Fact>
    Public Sub ConsolidationPatternHandsOnAFractionalAnchorDistance()
        Start(Nothing)
        EldeLin.modMain.gdelCreatePlottable = AddressOf CreateByName
        Call New CLanguageLib().InitSDK(New SortedList(), New SortedList(), New SortedList From {{"PAT7-CNS", GetType(CPatternParameters).FullName}})
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, MakeBars())
        ' The eleven arguments are handed to the system's eleven parameters; 2.5F is the seventh.
        _modIndicators.PatternConsolidation(0, 0, 1.5F, 8.0F, 10, 50, 2.5F, 0.5F, 4.0F, 1, 2)
        _modMain._PopObjects()
        ' The anchor distance is the seventh value the system gets.
        Assert.Equal(2.5F, CPatternParameters.afLastRun(6))
    End Sub

    <Fact>
    Public Sub StopScriptTakesTheFirstExitFromEntryOn()
        Start(Nothing)
        ' The stop runs for a long entered at bar 5, whose close is 105, over records 5 to 29.
        _modMain._PushObjects(enumVBAScriptType.enuStop, MakeBars(), 0, 29, Nothing, New OSUtility.CSignals(), enuSignals.enuSignalsLong, 5, 29, 105, Nothing, Nothing)
        Signal.Type(3) = Signal.ExitSignal
        ' An exit before the entry bar is ignored, so no exit is set yet.
        Assert.False(Signal._ExitSet)
        Signal.Type(10) = Signal.ExitSignal
        ' A later exit does not replace the first one at or after the entry, so both exit records
        ' stay at 10.
        Signal.Type(12) = Signal.ExitSignal
        Dim nExit As Integer = Signal.ExitRecord
        Dim nStopExit As Integer = Signal._StopExitRecord
        _modMain._PopObjects()
        Assert.Equal(10, nExit)
        Assert.Equal(10, nStopExit)
    End Sub

End Class
