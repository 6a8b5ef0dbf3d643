Option Strict On
Option Explicit On
Imports System.Drawing
Imports EldeLin

''' <summary>
''' Darvas breakout system. Signals are raised only on bars where indDarvas flags a completed
''' box, and the box top and bottom at that bar decide long or short.
''' </summary>
Public Class CDARSystem
    Inherits EldeLin.CSystemBase

    Public Sub New()

        MyBase.New()

        Dim lPar As Integer
        ' All per-item arrays are declared with upper bound 3, so each holds four entries.
        ' They must stay aligned with the count of 4 passed to InitializeDisplaySettings and
        ' InitializeParameters.
        Dim sDispDesc(3), sDispToolTip As String, lDisp As Integer
        Dim asParamDesc(3) As String, abDisp(3) As Boolean, aclrDisp(3) As Color, alnDisp(3) As enuLineStyle
        Dim anDispWidth(3) As Short, afOptInc(3) As Single, afOptMin(3) As Single, afOptMax(3) As Single
        Dim afDefault(3) As Single, anParType(3) As enuParamType

        sDispToolTip = "The Darvas breakout system generates signals when the " & _
                        "price closes above the top of the box or below the bottom of the box. " & _
                        "The high first method is used to calculate the box."
        sDispDesc(0) = "Darvas Box"
        sDispDesc(1) = "Current Price Warning Line"
        sDispDesc(2) = "Warning Line Top"
        sDispDesc(3) = "Warning Line Bottom"
        aclrDisp(0) = Color.DarkGoldenrod
        aclrDisp(1) = Color.DarkGoldenrod
        aclrDisp(2) = Color.Green
        aclrDisp(3) = Color.Red
        alnDisp(0) = enuLineStyle.enuLineStyleSolid
        alnDisp(1) = enuLineStyle.enuLineStyleDot
        alnDisp(2) = enuLineStyle.enuLineStyleDot
        alnDisp(3) = enuLineStyle.enuLineStyleDot
        anDispWidth(0) = 2
        anDispWidth(1) = 1
        anDispWidth(2) = 1
        anDispWidth(3) = 1
        asParamDesc(0) = "Close Above"
        asParamDesc(1) = "Close Below"
        asParamDesc(2) = "Top Based Box Confirms"
        asParamDesc(3) = "Warning Line Percent"
        anParType(0) = enuParamType.enuParamTypeBoolean
        anParType(1) = enuParamType.enuParamTypeBoolean
        anParType(2) = enuParamType.enuParamTypeFloat
        anParType(3) = enuParamType.enuParamTypeFloat
        afDefault(0) = 1
        afDefault(1) = 1
        ' The top-based box confirmation count defaults to 3, and its optimisation range is 3
        ' to 10.
        afDefault(2) = 3
        ' A warning line percent of 0 turns the warning lines off. They are drawn only for
        ' values strictly between 0 and 100.
        afDefault(3) = 0.0#
        afOptMin(0) = 0.0#
        afOptMin(1) = 0.0#
        afOptMin(2) = 3
        afOptMin(3) = 0
        afOptMax(0) = 1
        afOptMax(1) = 1
        afOptMax(2) = 10
        afOptMax(3) = 100
        afOptInc(0) = 1
        afOptInc(1) = 1
        afOptInc(2) = 1
        afOptInc(3) = 1
        abDisp(0) = True
        abDisp(1) = True
        abDisp(2) = True
        ' The bottom warning line is the only display item switched off by default.
        abDisp(3) = False

        'System settings
        InitializeSystem(EldeLin.enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Darvas Classic Breakout System", "DAR-B", sDispToolTip)

        'Parameters
        InitializeDisplaySettings(4, sDispDesc, aclrDisp, alnDisp, anDispWidth)
        InitializeParameters(4, asParamDesc, anParType, afDefault)
        InitializeOptimization(afOptMin, afOptMax, afOptInc, abDisp)

    End Sub


    'Summary:
    '   Property returning the Advisor text, used for the automated help generation.

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "Darvas Breakout (Classic)"
        End Get
    End Property

    'Summary:
    '   Returns the number of bars needed to warm up the system calculations.  Before this
    '   function is called, the maximum parameter values may be normalized to ensure that 
    '   the correct number of warmup bars are returned. 
    '
    'Returns:
    '   Number of bars needed to warm up system calculations.
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        'Daily Darvas
        WarmupPeriod = 0

    End Function

    'Summary:
    '   Generate system signals for the defined data series.
    'Parameters:
    '   lStartRec:      First record to be analyzed.
    '   lEndRec:        Last record to be analyzed.
    '   oDP:            A class containing price and volume data.
    '   oSignals:       A class that is used to store all system signals.
    '   oIndicators:    An indicator library, used if an indicator is needed
    '                   to generate signals for the system.
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                        ByVal oIndicators As CIndicatorLibBase)

        ' No plot object is passed and bPlot is False, so RunSignals never touches oPlot on
        ' this path.
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

    End Sub


    'Summary:
    '   Create the system plot.  This function is used to add custom drawings or overlays
    '   to the plot of an individual system.
    'Parameters:
    '   oDP:            A class containing price and volume data.
    '   oSignals:       A class that is used to store all system signals.
    '   oIndicators:    An indicator library, used if an indicator is needed
    '                   to generate signals for the system.
    '   oPlot:          The plot class.
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                        ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' This recomputes over every record and adds the breakout signals to oSignals again
        ' before drawing.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

    End Sub

    ''' <summary>
    ''' Parameter 0 or 1 set to non-zero requires a close beyond the box. Zero lets an intrabar
    ''' high or low count as the breakout. Parameter 2 is passed to indDarvas as a Short, and
    ''' parameter 3 is the warning line percent.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                        ByVal oDP As INSDP, ByVal oSignals As IOTSignals, _
                        ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        Dim bCloseThruTop As Boolean, bCloseThruBottom As Boolean
        Dim afTops() As Single, afBottoms() As Single, afWarningTop() As Single, afWarningBottom() As Single
        Dim alWarning() As Integer, abCloseBreakout() As Boolean
        Dim sSignal As enuSignals, lRecs As Integer, lBox As Integer, lBar As Integer, fTop As Single, fBottom As Single

        bCloseThruTop = mafParamValue(0) <> 0                   ' Close above top
        bCloseThruBottom = mafParamValue(1) <> 0                ' Close below bottom

        ' Adjust range to exclude warmup period
        If lEndRec <= 0 Then Exit Sub
        ' A negative start is clamped to 0. An end at or before 0, or before the start, draws
        ' and signals nothing. For example, start 10 and end 19 give lRecs = 10.
        If lStartRec < 0 Then lStartRec = 0
        If lEndRec < lStartRec Then Exit Sub
        lRecs = lEndRec - lStartRec + 1

        'calculate daily darvas boxes
        If Not indDarvas(oDP, lStartRec, lRecs, bCloseThruTop, bCloseThruBottom, CShort(mafParamValue(2)), _
                            afTops, afBottoms, alWarning, abCloseBreakout) Then Exit Sub

        ' First use Darvas box to determine signals
        For lBar = lStartRec To lEndRec
            ' The result arrays are read at absolute bar numbers, so indDarvas must fill them
            ' at least through lEndRec.
            If abCloseBreakout(lBar) = True Then
                ' The long test runs first, so a bar beyond both top and bottom yields only a
                ' long breakout.
                If ((bCloseThruTop = True) AndAlso (oDP.Close(lBar) > afTops(lBar))) OrElse _
                    ((bCloseThruTop = False) AndAlso (oDP.High(lBar) > afTops(lBar))) Then
                    'Add long breakout
                    oSignals.AddSignal(enuSignals.enuSignalsLong, lBar)
                ElseIf ((bCloseThruBottom = True) AndAlso (oDP.Close(lBar) < afBottoms(lBar))) OrElse _
                    ((bCloseThruBottom = False) AndAlso (oDP.Low(lBar) < afBottoms(lBar))) Then
                    'Add short breakout
                    oSignals.AddSignal(enuSignals.enuSignalsShort, lBar)
                End If
            End If
        Next lBar

        'create the plot
        If bPlot Then

            For lBar = lStartRec To lEndRec
                'Draw the box top and bottom
                If abCloseBreakout(lBar) = True Then
                    ' alWarning holds the bar where the box starts. These four lines draw the
                    ' top, bottom, left and right edges of the rectangle from that bar to the
                    ' completion bar.
                    oPlot.PlotPriceLine(alWarning(lBar), afTops(lBar), lBar, afTops(lBar), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    oPlot.PlotPriceLine(alWarning(lBar), afBottoms(lBar), lBar, afBottoms(lBar), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    oPlot.PlotPriceLine(alWarning(lBar), afTops(lBar), alWarning(lBar), afBottoms(lBar), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    oPlot.PlotPriceLine(lBar, afBottoms(lBar), lBar, afTops(lBar), manLineColor(0), manLineStyle(0), manLineWidth(0))
                ElseIf lBar = lEndRec Then
                    'Draw current price warning line
                    oPlot.PlotPriceLine(alWarning(lBar), afTops(lBar), lBar, afTops(lBar), manLineColor(1), manLineStyle(1), manLineWidth(1))
                End If
            Next lBar

            'draw warning lines
            If (mafParamValue(3) > 0.0#) And (mafParamValue(3) < 100.0#) Then
                ' Warning lines are drawn only on completed-box bars.
                For lBar = lStartRec To lEndRec
                    If abCloseBreakout(lBar) = True Then
                        'Draw warning lines of top's x% below the top of the box and bottom's x% above the bottom of the box
                        fTop = afTops(lBar) - (afTops(lBar) - afBottoms(lBar)) * (mafParamValue(3) / 100)
                        fBottom = afBottoms(lBar) + (afTops(lBar) - afBottoms(lBar)) * (mafParamValue(3) / 100)
                        oPlot.PlotPriceLine(alWarning(lBar), fTop, lBar, fTop, manLineColor(2), manLineStyle(2), manLineWidth(2))
                        oPlot.PlotPriceLine(alWarning(lBar), fBottom, lBar, fBottom, manLineColor(3), manLineStyle(3), manLineWidth(3))
                    End If
                Next lBar
            End If

        End If

    End Sub

End Class

''' <summary>
''' Trailing stop placed a cushion below the last box bottom for longs, or above the last box
''' top for shorts. Box arrays are cached per symbol and reused across calls.
''' </summary>
Public Class CDBStop
    Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Starting with one element makes the Length check see too little data when lEntryRec &gt;
    ''' 0, so the first call always fills the cache. mafBottoms and mabCompleteBox are only read
    ''' after that fill.
    ''' </summary>
    Private mafTops(0) As Single
    Private mafBottoms() As Single
    Private mabCompleteBox() As Boolean
    Private mfPercentOffset As Single                       ' Number of percent above or below stock changes

    Public Sub New()

        MyBase.New()

        Dim asParamDesc() As String, aclrDisp() As Color, alnDisp() As enuLineStyle, anParamType() As enuParamType
        Dim sToolTip As String, abOptAdj() As Boolean, afOptMin() As Single, afOptMax() As Single, afOptInc() As Single
        Dim afDefault() As Single, afMin() As Single, afMax() As Single
        Dim abParamAdj() As Boolean

        sToolTip = "Signals an exit when price crosses the top of the last box for shorts and " & _
                    "the bottom of the last box for longs."
        ReDim aclrDisp(0)
        aclrDisp(0) = Color.Red
        ReDim alnDisp(0)
        alnDisp(0) = enuLineStyle.enuLineStyleSolid
        ' Parameter 0 is the cushion and parameter 1 the ATR period count. ATR periods matter
        ' only when the unit is ATR.
        ReDim asParamDesc(1)
        asParamDesc(0) = "Cushion"
        asParamDesc(1) = "ATR Periods "
        ReDim anParamType(1)
        anParamType(0) = enuParamType.enuParamTypeFloat
        anParamType(1) = enuParamType.enuParamTypeInteger
        ReDim afDefault(1)
        afDefault(0) = 0
        afDefault(1) = 14
        ReDim afMin(1)
        afMin(0) = 0
        afMin(1) = 6
        ReDim afMax(1)
        afMax(0) = 3
        afMax(1) = 22
        ReDim afOptInc(1)
        afOptInc(0) = 0.5
        afOptInc(1) = 4
        ReDim abOptAdj(1)
        abOptAdj(0) = True
        abOptAdj(1) = True
        ReDim afOptMin(1)
        afOptMin(0) = 0.0#
        afOptMin(1) = 6
        ReDim afOptMax(1)
        afOptMax(0) = 3
        afOptMax(1) = 22
        ReDim abParamAdj(1)
        abParamAdj(0) = True
        abParamAdj(1) = False
        'Initialize common stop properties
        InitializeStop(True, True, enuPriceUnit.enuPriceUnitPoints, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)

        'Set descriptions
        InitializeDescription("Darvas Box Classic Stop", "Darvas Box Classic Stop", sToolTip, "DC")

        'Plot settings
        InitializeDisplaySettings(1, Nothing, aclrDisp, alnDisp, Nothing)

        'Parameters
        InitializeParameters(2, asParamDesc, anParamType, afDefault)
        ' Display limits are a cushion of 0 to 3 and ATR periods of 6 to 22.
        InitializeParameterDisplaySettings(afMin, afMax, Nothing, Nothing, Nothing, Nothing)
        'Optimization info
        InitializeOptimization(afOptMin, afOptMax, afOptInc, abOptAdj)

    End Sub

    'Summary:
    '   Returns a description of the stop and its cushion.
    Public Overrides ReadOnly Property Summary() As String
        Get

            ' Any other unit only asserts, and the property then returns Nothing.
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPoints
                    Summary = "Darvas Box Classic Stop with " & mafParamValue(0) & " points cushion."
                Case enuPriceUnit.enuPriceUnitPercent
                    Summary = "Darvas Box Classic Stop with " & mafParamValue(0) & "% cushion."
                Case enuPriceUnit.enuPriceUnitATR
                    Summary = "Darvas Box Classic Stop with " & mafParamValue(0) & " ATR cushion."
                Case enuPriceUnit.enuPriceUnitPip
                    Summary = "Darvas Box Classic Stop with " & mafParamValue(0) & " PIP cushion."
                Case Else
                    Debug.Assert(False)
            End Select

        End Get
    End Property

    'Summary:
    '   Method used to calculate the exit level of a system. This method is used by 
    '   exit module of the OSCCustomOpt and OSCOptimize to calculate the exit info
    '   on previous day's data. To exit on same days close, the system must also 
    '   overload the SameDayExit property. This function should set the bExit and 
    '   nExitBar fields of the SExitInfo data type.
    '
    'Parameters:
    '   oDP:                    CNSDPBase object used for exit calculation.
    '   oIndicators:            CIndicatorLibBase object used for exit calculation.
    '   lEntryRec:              Record the system was entered.
    '   nEntry:                 Entry level of system.
    '   bCloseThruStop:         Signal exit when price closes through stop
    '   anLongAdvisor():        An array which contains the advisor orientation records for system longs. A value of 1
    '                           means the XODT is a long advisor for the corresponding record number; otherwise it's 0.
    '   anShortAdvisor():       An array which contains the advisor orientation records for system shorts. A value of 1
    '                           means the XODT is a short advisor for the corresponding record number; otherwise it's 0.
    '   tExitInfo:              Output parameters for exits.
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
                ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
                ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim afHigh() As Single, afLow() As Single, lExit As Integer, fStopLevel As Single
        Dim lHighestHigh As Integer, lLowestLow As Integer

        ' The entry bar must be at least 1 because the stop reads the bar before it. This
        ' method also leaves tExitInfo untouched when the unit is ATR and the period count is
        ' not positive.
        If lEntryRec <= 0 Then Exit Sub

        ' Cushion must be in ATRs
        If (mafParamValue(1) <= 0) AndAlso (mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub

        ' Which prices to use for exit
        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
                'Use custom entry value for calculations
            Case INSStops.enuEntryCalcOptions.enuOpen
                ' NextOpen uses the entry bar itself. Close and HighLow use the bar before
                ' entry, taking the low for longs and the high for shorts.
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong = True Then fEntryValue = oDP.Low(lEntryRec - 1) Else fEntryValue = oDP.High(lEntryRec - 1)
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        'determine exit prices
        If bCloseThruStop = True Then
            ' When exiting on a close through the stop, closes serve as both the high and the
            ' low series.
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        tExitInfo.bActive = True
        'Get initial loss level
        tExitInfo.fCurrentLossLevel = GetStop(oDP, bLong, lEntryRec, fEntryValue)
        ' Seeding the next level with the entry-bar level makes the first loop pass test
        ' against it.
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        If bLong = True Then
            ' The scan runs up to the nExitBar value the caller supplies. If no crossing is
            ' found, nExitBar keeps that value.
            For lExit = lEntryRec To tExitInfo.nExitBar
                'Update loss variables
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                'Check if market closed below lowest low
                If (afLow(lExit - 1) > tExitInfo.fCurrentLossLevel) And (afLow(lExit) <= tExitInfo.fCurrentLossLevel) Then
                    tExitInfo.nExitBar = lExit
                    tExitInfo.nSigExit = enuStops.enuStopTrailPivot
                    Exit Sub
                End If
                ' GetStop reads the box at lExit - 1, so this level applies to the following
                ' bar.
                tExitInfo.fNextLossLevel = GetStop(oDP, bLong, lExit, fEntryValue)
            Next lExit
        Else
            For lExit = lEntryRec To tExitInfo.nExitBar
                'Update loss variables
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                'Check if market closed above highest high
                If (afHigh(lExit - 1) < tExitInfo.fCurrentLossLevel) And (afHigh(lExit) >= tExitInfo.fCurrentLossLevel) Then
                    tExitInfo.nExitBar = lExit
                    tExitInfo.nSigExit = enuStops.enuStopTrailPivot
                    Exit Sub
                End If
                tExitInfo.fNextLossLevel = GetStop(oDP, bLong, lExit, fEntryValue)
            Next lExit
        End If

    End Sub

    'Summary:
    '   This function is used plot the trailing stop. It should be overloaded if the
    '   plot does not simply plot a price line from the last entry to the last exit
    '   (such as a max close loss).
    'Parameters:
    '   oDP:                CNSDPBase object used for the plotting.
    '   oSignals:           CSignalsBase object containing the entry and exit signals.
    '   oIndicators:        An indicator library to facilitate any indicator calaculations.
    '   oPlot:              A plot object used to plot price lines.
    '   anLongAdvisor():    An array which contains the advisor orientation records for system longs. A value of 1
    '                       means the XODT is a long advisor for the corresponding record number; otherwise it's 0.
    '   anShortAdvisor():   An array which contains the advisor orientation records for system shorts. A value of 1
    '                       means the XODT is a short advisor for the corresponding record number; otherwise it's 0.
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
            ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        Dim lEntry As Integer, lExit As Integer, lLastExit As Integer, lSignal As Integer
        Dim fEntryValue As Single, bLong As Boolean, bFound As Boolean
        Dim fStopLevel As Single, fNewstopLevel As Single, lRec As Integer

        ' Trades whose entry record is 0 end the loop because the stop needs the bar before
        ' entry.
        If oDP.NumRec <= 0 Then Exit Sub
        ' Cushion must be in ATRs
        If (mafParamValue(1) <= 0) AndAlso (mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub

        'Get the first set of signals
        bFound = oSignals.GetNextTrade(0, lEntry, lExit, lLastExit, lSignal, fEntryValue, bLong)

        'Fix the entry date of the system
        'Plot the stop lines
        Do While bFound And (lEntry > 0)
            ' Which prices to use for exit
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuEntry
                    'Use custom entry value for calculations
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntry)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntry - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong = True Then fEntryValue = oDP.Low(lEntry - 1) Else fEntryValue = oDP.High(lEntry - 1)
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            'Get initial loss level
            fStopLevel = GetStop(oDP, bLong, lEntry, fEntryValue)

            For lRec = lEntry To lExit
                fNewstopLevel = GetStop(oDP, bLong, lRec, fEntryValue)
                ' A segment is drawn only while the level is unchanged between consecutive
                ' bars. When the box moves the line shows a gap rather than a vertical jump.
                If (fStopLevel = fNewstopLevel) And (lRec > lEntry) Then
                    oPlot.PlotPriceLine(lRec - 1, fStopLevel, lRec, fNewstopLevel, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
                fStopLevel = fNewstopLevel
            Next lRec

            ' The search resumes from the last exit so each trade is plotted once.
            bFound = oSignals.GetNextTrade(lLastExit, lEntry, lExit, lLastExit, lSignal, fEntryValue, bLong)
        Loop

    End Sub


    ''' <summary>
    ''' Reverse of GetStop. It turns a given stop level into a cushion in the current unit and
    ''' stores it in mafParamValue(0). For example, Percent, long, box bottom 100, stop 98 and
    ''' entry 105 give 100 * 2 / 105, about 1.905.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
                ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

        Dim fDiff As Single, fATR As Single
        Dim alBarType() As Integer, lRec As Integer

        If lEntryRec <= 0 Then Exit Sub
        ' Cushion must be in ATRs
        If (mafParamValue(1) <= 0) AndAlso (mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub

        ' Recalculate if we have new data
        If (StrComp(msSymbol, oDP.Symbol, CompareMethod.Text) <> 0) Or (mafTops.Length - 1 < lEntryRec) Then
            'Get the buy and sell stop across the entire DP
            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, alBarType, mabCompleteBox) Then Exit Sub
            ' The cache is rebuilt when the symbol changes (compared case-insensitively) or
            ' when the entry lies beyond the cached data. It always uses close-through on both
            ' sides and a confirmation count of 3, whatever the system's own parameters are.
            msSymbol = oDP.Symbol
        End If

        ' Get the ATR
        'get the difference between the entry price and the stop price
        If mafTops.Length - 1 >= lEntryRec - 1 Then
            ' The distance is measured from the box of the bar before entry: below the bottom
            ' for longs, above the top for shorts.
            fDiff = CSng(IIf(bLong = True, mafBottoms(lEntryRec - 1) - fStopLevel, fStopLevel - mafTops(lEntryRec - 1)))

            'convert the difference to the stop unit and record
            If (mnUnit = enuPriceUnit.enuPriceUnitATR) Then
                ' If the ATR is not a positive finite value, the cushion is left unchanged.
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))      ' Return ATR based off previous day
                If (fATR > -1.0E+38) And (fATR < 1.0E+38) And (fATR > 0) Then
                    mafParamValue(0) = fDiff / fATR
                End If
            ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPercent) Then
                mafParamValue(0) = 100.0! * fDiff / fEntryValue
            ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPip) And (oDP.SymbolType = enuSymbolType.enuSymbolTypeForex) Then
                ' Pips apply only to Forex symbols. Every other unit or symbol type stores the
                ' raw point distance.
                mafParamValue(0) = fDiff / CSng(oDP.ProfitData.Pip)
            Else
                mafParamValue(0) = fDiff
            End If
        Else
            ' Error Condition
        End If

    End Sub

    'Summary:
    '   Function used to get the stop for a specific record. 
    Private Function GetStop(ByVal oDP As INSDP, ByVal bLong As Boolean, _
                    ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single

        ' fRet stays 0 when indDarvas fails or the bar is outside the cached arrays.
        Dim fRet As Single
        Dim fCheck As Single, fATR As Single, alBarType() As Integer

        'if with ATR convert to points
        If (mnUnit = enuPriceUnit.enuPriceUnitATR) Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))      ' Return ATR based off previous day
            If (fATR > -1.0E+38) And (fATR < 1.0E+38) And (fATR > 0) Then
                fCheck = mafParamValue(0) * fATR
            Else
                ' With an unusable ATR the cushion becomes 1% of the entry value. For example,
                ' entry 50 gives 0.5.
                fCheck = fEntryValue * 0.01!                ' Arbitrary small number, if ATR not valid
            End If
        ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPercent) Then       ' Point filter is a % of Price and reversal amount is a %
            ' For example, entry 200 and a cushion of 1.5 give 3 points.
            fCheck = fEntryValue * mafParamValue(0) / 100.0!
        ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPip) And (oDP.SymbolType = enuSymbolType.enuSymbolTypeForex) Then
            fCheck = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
        Else
            fCheck = mafParamValue(0)
        End If

        ' Recalculate if we have new data
        If (StrComp(msSymbol, oDP.Symbol, CompareMethod.Text) <> 0) Or (mafTops.Length - 1 < lEntryRec) Then
            'Get the buy and sell stop across the entire DP
            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, alBarType, mabCompleteBox) Then Exit Function
            msSymbol = oDP.Symbol
        End If

        If mafTops.Length - 1 >= lEntryRec - 1 Then
            ' The level comes from the previous bar's box and is rounded to the tick size. For
            ' example, bottom 100 and a 3-point cushion give a long stop of 97.
            fRet = RoundLevel(CSng(IIf(bLong = True, mafBottoms(lEntryRec - 1) - fCheck, mafTops(lEntryRec - 1) + fCheck)), oDP.TickSize)
        Else
            ' Error condition, should not occur. Use zero for the stop level
        End If

        Return fRet

    End Function

    ''' <summary>
    ''' Only the cushion, index 0, can be adjusted. The ATR period count cannot.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            'return true for cushion
            Return nParamIndex = 0
        End Get


    End Property


End Class
