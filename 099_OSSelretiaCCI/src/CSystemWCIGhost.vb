#Region "Imports..."
Imports EldeLin
Imports System.Drawing
#End Region

''' <summary>
''' Woodie's Ghost System. Description see long version.
''' </summary>
Public Class CSystemWCIGhost
    Inherits CSystemBase

    ''' <summary>
    ''' The system declares three plots: CCI, bullish ghost and bearish ghost. RunSignals uses
    ''' their color, style and width at indices 0, 1 and 2 for the CCI line, the long pattern
    ''' lines and the short pattern lines. All parameter arrays use upper bound 3, which matches
    ''' the count 4 in InitializeParameters.
    ''' </summary>
    Public Sub New()

        Dim sDescription As String ' Detail description of system
        Dim aLineColor() As Color ' Array of default colors
        Dim aLineStyle() As enuLineStyle ' Array of default line styles
        Dim aLineWidth() As Short ' Array of default line widths
        Dim asPlotNames() As String ' Array of names of plots
        Dim aeParamTypes() As enuParamType ' Array of parameter types of system
        Dim asParamNames() As String ' Array of parameter names of system
        Dim aParamDefault() As Single ' Array of parameter default values for system
        Dim aParamMin() As Single ' Array of parameter min values for system
        Dim aParamMax() As Single ' Array of parameter max values for system
        Dim aParamResolution() As Single ' Array of parameter resolutions (minimum step) for system
        Dim aParamAdaptive() As Single ' Array of parameter default values for system
        Dim afDefaultPerformanceWeight() As Single ' Array of default weight of dependent variables
        Dim anStartExit() As Boolean

        sDescription = "The Woodie's Ghost system generates signals( long) when the CCI makes a Head and Shoulders type pattern. "
        ReDim asPlotNames(2)
        asPlotNames(0) = "CCI"
        asPlotNames(1) = "Bullish Ghost"
        asPlotNames(2) = "Bearish Ghost"
        ReDim aLineColor(2)
        aLineColor(0) = Color.Black
        aLineColor(1) = Color.Green
        aLineColor(2) = Color.Red
        ReDim aLineStyle(2)
        aLineStyle(0) = enuLineStyle.enuLineStyleSolid
        aLineStyle(1) = enuLineStyle.enuLineStyleSolid
        aLineStyle(2) = enuLineStyle.enuLineStyleSolid
        ReDim aLineWidth(2)
        aLineWidth(0) = 1
        aLineWidth(1) = 2
        aLineWidth(2) = 2

        '/* Describing parameter properties below */
        ReDim asParamNames(3) ' Set dimension of array of parameter names here
        ReDim aeParamTypes(3) ' Set dimension of array of parameter types here
        ReDim aParamDefault(3) ' Set dimension of array of parameter default values here
        ReDim aParamMin(3) ' Set dimension of array of parameter min values here
        ReDim aParamMax(3) ' Set dimension of array of parameter max values here
        ReDim aParamResolution(3) ' Set dimension of array of parameter resolutions here
        ReDim aParamAdaptive(3) ' Set dimension of array of parameter default values here
        ReDim afDefaultPerformanceWeight(3)
        ReDim anStartExit(3)
        ' Please add description of parameters here
        asParamNames(0) = "CCI Periods"
        ' Sensitivity is how far the CCI must retreat from the running extreme before that
        ' extreme is confirmed as a pivot. RunSignals receives it as the Integer nPivotSense.
        asParamNames(1) = "Sensitivity"
        asParamNames(2) = "Exit Magnitude"
        ' Inner Threshold caps the last two highs for long signals. Its negative is the floor
        ' for the last two lows for short signals.
        asParamNames(3) = "Inner Threshold"
        ' Please set parameter types here
        aeParamTypes(0) = enuParamType.enuParamTypeInteger
        aeParamTypes(1) = enuParamType.enuParamTypeFloat
        aeParamTypes(2) = enuParamType.enuParamTypeInteger
        aeParamTypes(3) = enuParamType.enuParamTypeInteger
        ' Please set parameter default values here. 
        aParamDefault(0) = 14
        aParamDefault(1) = 10
        aParamDefault(2) = 10
        aParamDefault(3) = 50
        ' Please set minimum allowed values for parameters here
        aParamMin(0) = 2
        aParamMin(1) = 10
        aParamMin(2) = 2
        aParamMin(3) = 0
        ' Please set maximum allowed values for parameters here
        aParamMax(0) = 100
        aParamMax(1) = 300
        aParamMax(2) = 100
        aParamMax(3) = 100
        ' Please set  parameter resolutions here (lowest possible change)
        aParamResolution(0) = 2
        aParamResolution(1) = 2
        aParamResolution(2) = 2
        aParamResolution(3) = 2
        ' This parameter is only used for stepped optimization
        aParamAdaptive(0) = 100
        aParamAdaptive(1) = 300
        aParamAdaptive(2) = 100
        aParamAdaptive(3) = 100
        ' Default performance weight
        afDefaultPerformanceWeight(0) = 1
        afDefaultPerformanceWeight(1) = 1
        afDefaultPerformanceWeight(2) = 1
        afDefaultPerformanceWeight(3) = 1
        '/* End of entering Parameter Values */

        ' Do not change the following calls!
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Selretia Ghost", "WCI-Ghost", sDescription)
        InitializeDisplaySettings(3, asPlotNames, aLineColor, aLineStyle, aLineWidth)
        InitializeParameters(4, asParamNames, aeParamTypes, aParamDefault)
        InitializeParameterDisplaySettings(aParamMin, aParamMax)
        InitializeOptimization(aParamResolution, aParamAdaptive, afDefaultPerformanceWeight, anStartExit)

    End Sub

    ''' <summary>
    ''' Generates the signals over all records and plots them together with the indicator and the patterns.
    ''' </summary>
    ''' <param name="oDP">Datapoint object, can be used to access price actions</param>
    ''' <param name="oSignals">Signal object, does not contain any signal yet, but can be used for bookkeeping</param>
    ''' <param name="oIndicators">Indicator library object</param>
    ''' <param name="oPlot">Plot object</param>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        ' Here I assume all signals have been generated. The next function call is optional as well, in which 
        ' the findings will be displayed in a grid below the graph in WealthLab.

        RunSignals(0, _
        oDP.NumRec - 1, _
        ParameterValue(0), _
        ParameterValue(1), _
        CInt(ParameterValue(2)), _
        CInt(ParameterValue(3)), _
        oDP, _
        oSignals, _
        oIndicators, _
        oPlot, _
        True, _
        Me.manLineColor, _
        Me.manLineStyle, _
        Me.manLineWidth)

    End Sub

    ''' <summary>
    ''' Generate signals on the array that gets passed in. These points are very important:
    ''' This function will be called multiple times during optimization and is essential to be implemented
    ''' for *_stepped and *_adaptive optimizers.
    ''' In this procedure the program should thee what range of records needs to be evaluated.
    ''' The system should NEVER EVER look at nEndRec (this would cause a forward bias and the result is not meaningful if the
    ''' data is deleted at that point. If we optimize a system on all records until nCurrentRec, and 
    ''' repeatingly call the system with nCurrentRec+1, nCurrentRec+2, ... and those calls call the system
    ''' specifying only records up to nCurrentRec+1, ..., then we have an out of sample (walk forward) run
    ''' (but do not forget to specify a cool down period longer than the longest trade possible to force
    ''' a forced exit at the point of the re-optimization).
    ''' If the system performs "re-entries" then it is important to realize that you might have more than
    ''' one signal in the array you pass back. You as the system writer are responsible for any 
    ''' book keeping there. To ease antiquated code, the caller (optimizer, wealth-lab .NET, or wealth-lab manual mode)
    ''' will generate signals and pass them in BUT initialized with EldeLin.enuSignals.NoSignal
    ''' </summary>
    ''' <param name="nStartRec">First bar to evaluate for signals</param>
    ''' <param name="nEndRec">Last bar to evaluate for signals</param>
    ''' <param name="oDP">DataPoint objects, contains the price action of the symbol traded</param>
    ''' <param name="oSignals">Array of signals as explained above. </param>
    ''' <param name="oIndicators">object to access the indicators.</param>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                        ByVal nEndRec As Integer, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal oSignals As CSignalsBase, _
                                        ByVal oIndicators As CIndicatorLibBase)
        ' Nothing is passed for the plot, with bPlot False, and oPlot is used only inside
        ' bPlot branches. CInt rounds parameters 2 and 3 before the call.
        RunSignals(nStartRec, _
                    nEndRec, _
                    ParameterValue(0), _
                    ParameterValue(1), _
                    CInt(ParameterValue(2)), _
                    CInt(ParameterValue(3)), _
                    oDP, _
                    oSignals, _
                    oIndicators, _
                    Nothing, _
                    False, _
                    Me.manLineColor, _
                    Me.manLineStyle, _
                    Me.manLineWidth)
    End Sub

    ''' <summary>
    ''' Calculates the warmup period from the maximum parameter values.
    ''' </summary>
    ''' <param name="afMaxParam">Array of parameters to calculate warmup from</param>
    ''' <returns>retuns the warmup period needed by this system</returns>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' Warmup is the largest CCI period tested, converted to Integer with rounding.
        ' RunSignals itself starts work 2 * CCI Periods after nStartRec.
        Return afMaxParam(0)
    End Function

#Region "Private Shared Implementation..."

    ''' <summary>
    ''' Calculates the CCI, finds its pivots, generates the signals on the ghost patterns and plots them if requested.
    ''' </summary>
    ''' <param name="oDP">Datapoint object, can be used to access price actions</param>
    ''' <param name="oSignals">Signal object, does not contain any signal yet, but can be used for bookkeeping</param>
    ''' <param name="oIndicators">Indicator library object</param>
    ''' <param name="oPlot">Plot Object</param>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                    ByVal nEndRec As Integer, _
                    ByVal nCCIPeriods As Integer, _
                    ByVal nPivotSense As Integer, _
                    ByVal fExitMagnitude As Single, _
                    ByVal fInnerThreshold As Single, _
                    ByVal oDP As CNSDPBase, _
                    ByVal oSignals As CSignalsBase, _
                    ByVal oIndicators As CIndicatorLibBase, _
                    ByVal oPlot As CSystemPlotBase, _
                    ByVal bPlot As Boolean, _
                    ByVal anColor() As Integer, _
                    ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

        Dim afCCI(), afEnd(), afStart() As Single
        Dim bSoldish, bBuydish, bExitLong, bExitShort, bScurve1, bScurve2, bInnerDown, bInnerUp As Boolean

        ' The band arrays are indexed by absolute bar from 0 to nEndRec. Only nStartCalc
        ' onward is set to plus or minus 300 below; the rest stay 0.
        ReDim afStart(nEndRec), afEnd(nEndRec)

        Dim fHighPivot1, fHighPivot2, fHighPivot3, fLowPivot1, fLowPivot2, fLowPivot3 As Single
        Dim fCurrentPivot, fEntryLevel, fExitLevel As Single

        Dim nHighPivot1Bar, nHighPivot2Bar, nHighPivot3Bar As Integer
        Dim nLowPivot1Bar, nLowPivot2Bar, nLowPivot3Bar, nCurrentPivot As Integer
        Dim nCount, nLength, nStartCalc, nTrend As Integer
        Dim nBarPr As Integer
        Dim afHigh(), afLow(), afClose() As Single

        ' Empty high slots start at -300 and empty low slots at +300, the band limits. The
        ' bScurve tests need the third pivot bar after nStartCalc, so no pattern signal fires
        ' until the third latest high (for longs) or low (for shorts) sits past that bar.
        fHighPivot1 = -300
        fHighPivot2 = -300
        fHighPivot3 = -300

        fLowPivot1 = 300
        fLowPivot2 = 300
        fLowPivot3 = 300


        ' Bar 0 marks a slot not yet filled. The line formulas below fall back to 0 unless
        ' pivot 1's bar lies after pivot 2's.
        nHighPivot1Bar = 0
        nHighPivot2Bar = 0
        nHighPivot3Bar = 0
        nLowPivot1Bar = 0
        nLowPivot2Bar = 0
        nLowPivot3Bar = 0

        ' Some variable used to deal with the length of the backtest 
        nLength = nEndRec - nStartRec + 1
        ' Avoiding function calls makes the code running faster. We are actually not really getting all the benefits here
        ' but this is an educational example....
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' Determining the startup bar
        nStartCalc = nStartRec + 2 * nCCIPeriods
        ' nStartCalc lies 2 * CCI Periods past nStartRec. With no bar after it, or when indCCI
        ' fails, nothing is signalled or plotted.
        If nStartCalc >= nEndRec Then Exit Sub

        ' Now we need to calculate the CCI values
        If Not oIndicators.indCCI(nStartRec _
                        , nLength _
                        , afHigh _
                        , afLow _
                        , afClose _
                        , nCCIPeriods _
                        , afCCI) Then Exit Sub

        ' Setting the scale of the indicator plot
        For nCount = nStartRec To nStartCalc - 1
            ' This also zeroes bar nStartCalc - 1, which the trend seed below reads.
            afCCI(nCount) = 0
        Next nCount

        For nCount = nStartCalc To nEndRec
            afEnd(nCount) = 300
            afStart(nCount) = -300
        Next nCount
        '------------------------------------------------------------------------------
        ' End of pre computations. Starting to generate signals and plot them.

        ' First we need to find the pivots: 

        ' 1. Look at Minimum count or Maximum count. 
        If afCCI(nStartCalc) > afCCI(nStartCalc - 1) Then
            ' Because afCCI(nStartCalc - 1) is now 0, this compares the first live value with
            ' 0. A value above 0 seeds an uptrend with a low pivot of -30 one bar back;
            ' otherwise the seed is a downtrend with a high pivot of +30. Either way, the
            ' running pivot starts at bar nStartCalc.
            nTrend = 1
            nLowPivot1Bar = nStartCalc - 1
            fLowPivot1 = afCCI(nStartCalc - 1) - 30
            fCurrentPivot = afCCI(nStartCalc)
            nCurrentPivot = nStartCalc
        Else
            nTrend = -1
            nHighPivot1Bar = nStartCalc - 1
            fHighPivot1 = afCCI(nStartCalc - 1) + 30
            fCurrentPivot = afCCI(nStartCalc)
            nCurrentPivot = nStartCalc
        End If

        ' Each bar first prices the two lines, then tests patterns and signals, and only then
        ' updates the pivots. The tests therefore use pivots known up to the previous bar, and
        ' a pivot confirmed on this bar affects signals only from the next bar on. At
        ' nStartCalc, nCount - 1 reads the zeroed bar.
        For nCount = nStartCalc To nEndRec
            ' 2. calculate Slope
            If nLowPivot1Bar - nLowPivot2Bar > 0 Then
                ' This is the exit line through the last two confirmed lows, extended to this
                ' bar. Example: low 2 of -100 at bar 40 and low 1 of -60 at bar 50 give 40 *
                ' 15 / 10 - 100 = -40 at bar 55.
                fExitLevel = (fLowPivot1 - fLowPivot2) * (nCount - nLowPivot2Bar) / (nLowPivot1Bar - nLowPivot2Bar) + (fLowPivot2)
            Else
                fExitLevel = 0
            End If
            If nHighPivot1Bar - nHighPivot2Bar > 0 Then
                ' This is the entry line through the last two confirmed highs, extended the
                ' same way. Equal highs give a flat line.
                fEntryLevel = (fHighPivot1 - fHighPivot2) * (nCount - nHighPivot2Bar) / (nHighPivot1Bar - nHighPivot2Bar) + (fHighPivot2)
            Else
                fEntryLevel = 0
            End If

            ' 3. Chart Patterns

            ' Evaluating ghosts
            bSoldish = nTrend = 1 And fLowPivot1 > fLowPivot2 + 30 And fLowPivot3 > fLowPivot2 + 30
            ' The line above covers the uptrend case, where lows 1 and 3 each sit more than 30
            ' above low 2. In a downtrend, the running low and low 2 must each sit more than
            ' 30 above low 1. The first = in these lines assigns and the rest compare; And
            ' evaluates every operand.
            bSoldish = bSoldish Or (nTrend = -1 And fCurrentPivot > fLowPivot1 + 30 And fLowPivot2 > fLowPivot1 + 30)
            ' Highs mirror this. In an uptrend, the running high and high 2 each sit more than
            ' 30 below high 1. In a downtrend, highs 1 and 3 each sit more than 30 below high
            ' 2.
            bExitShort = nTrend = 1 And fCurrentPivot < fHighPivot1 - 30 And fHighPivot2 < fHighPivot1 - 30
            bExitShort = bExitShort Or (nTrend = -1 And fHighPivot1 < fHighPivot2 - 30 And fHighPivot3 < fHighPivot2 - 30)

            ' bScurve1 checks the last two lows against the negative threshold, and bScurve2
            ' checks the last two highs against the threshold itself. Example with 50: highs
            ' of 40 and 10 pass bScurve2, while a high of 60 fails it.
            bScurve1 = fLowPivot1 > 0 - fInnerThreshold And fLowPivot2 > 0 - fInnerThreshold And nLowPivot3Bar > nStartCalc
            bScurve2 = fHighPivot1 < fInnerThreshold And fHighPivot2 < fInnerThreshold And nHighPivot3Bar > nStartCalc

            ' A long needs three things: the bullish pattern, bScurve2, and a cross from below
            ' the entry line to above it on this bar. Both sides are strict, so touching the
            ' line is no cross. The next line mirrors this for shorts using bExitShort,
            ' bScurve1 and the exit line.
            bBuydish = bSoldish And bScurve2 And afCCI(nCount) > fEntryLevel And afCCI(nCount - 1) < fEntryLevel
            bExitLong = bExitShort And bScurve1 And afCCI(nCount) < fExitLevel And afCCI(nCount - 1) > fExitLevel

            ' 4. Generate signals
            If bBuydish And nTrend = 1 Then
                bInnerDown = False

                ' Both long branches add the same signal. They differ only in the lines drawn,
                ' because in a downtrend the running low is the newest point of the pattern.
                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, nCount)
                If bPlot Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, nCount, afCCI(nCount) - 20, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                    ' Plot also the following lines
                    oPlot.PlotFullLine(nLowPivot1Bar, fLowPivot1, nCount, afCCI(nCount), anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot1Bar, fHighPivot1, nLowPivot1Bar, fLowPivot1, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot2Bar, fLowPivot2, nHighPivot1Bar, fHighPivot1, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot2Bar, fHighPivot2, nLowPivot2Bar, fLowPivot2, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot3Bar, fLowPivot3, nHighPivot2Bar, fHighPivot2, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot3Bar, fHighPivot3, nLowPivot3Bar, fLowPivot3, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot2Bar, fHighPivot2, nCount, fEntryLevel, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                End If
            ElseIf bBuydish And nTrend = -1 Then
                bInnerDown = False

                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, nCount)
                If bPlot Then
                    ' Add the signal to the plot
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, nCount, afCCI(nCount) - 20, EldeLin.enuPCDChartZone.enuChartZonePlot1)

                    oPlot.PlotFullLine(nCurrentPivot, fCurrentPivot, nCount, afCCI(nCount), anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    ' Plot also the following lines
                    oPlot.PlotFullLine(nHighPivot1Bar, fHighPivot1, nCurrentPivot, fCurrentPivot, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot1Bar, fLowPivot1, nHighPivot1Bar, fHighPivot1, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot2Bar, fHighPivot2, nLowPivot1Bar, fLowPivot1, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot2Bar, fLowPivot2, nHighPivot2Bar, fHighPivot2, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot3Bar, fHighPivot3, nLowPivot2Bar, fLowPivot2, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot2Bar, fHighPivot2, nCount, fEntryLevel, anColor(1), anStyle(1), anWidth(1), afStart, afEnd)
                End If
            ElseIf bExitLong And nTrend = -1 Then
                bInnerUp = False

                ' This is a short entry; the two short branches again differ only in the lines
                ' drawn.
                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, nCount)
                If bPlot Then
                    ' Add the signal to the plot
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, nCount, afCCI(nCount) + 20, EldeLin.enuPCDChartZone.enuChartZonePlot1)

                    ' Plot also the following lines
                    oPlot.PlotFullLine(nHighPivot1Bar, fHighPivot1, nCount, afCCI(nCount), anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot1Bar, fLowPivot1, nHighPivot1Bar, fHighPivot1, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot2Bar, fHighPivot2, nLowPivot1Bar, fLowPivot1, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot2Bar, fLowPivot2, nHighPivot2Bar, fHighPivot2, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot3Bar, fHighPivot3, nLowPivot2Bar, fLowPivot2, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot3Bar, fLowPivot3, nHighPivot3Bar, fHighPivot3, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot2Bar, fLowPivot2, nCount, fExitLevel, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                End If
            ElseIf bExitLong And nTrend = 1 Then
                bInnerUp = False

                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, nCount)
                If bPlot Then
                    ' Add the signal to the plot
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, nCount, afCCI(nCount) + 20, EldeLin.enuPCDChartZone.enuChartZonePlot1)

                    ' Plot also the following lines
                    oPlot.PlotFullLine(nCurrentPivot, fCurrentPivot, nCount, afCCI(nCount), anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot1Bar, fLowPivot1, nCurrentPivot, fCurrentPivot, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot1Bar, fHighPivot1, nLowPivot1Bar, fLowPivot1, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot2Bar, fLowPivot2, nHighPivot1Bar, fHighPivot1, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nHighPivot2Bar, fHighPivot2, nLowPivot2Bar, fLowPivot2, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot3Bar, fLowPivot3, nHighPivot2Bar, fHighPivot2, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                    oPlot.PlotFullLine(nLowPivot2Bar, fLowPivot2, nCount, fExitLevel, anColor(2), anStyle(2), anWidth(2), afStart, afEnd)
                End If
            End If

            ' 5. Find pivots and shift them by one
            If nTrend > 0 Then
                ' In an uptrend, a new high moves the running pivot. A drop of more than
                ' nPivotSense below it confirms it as high pivot 1 and shifts the older highs
                ' down, dropping the oldest. The trend then turns down, with this bar as the
                ' running low. Example with sensitivity 10: from a running high of 120, a
                ' value of 109 confirms it, but 110 does not.
                If afCCI(nCount) > fCurrentPivot Then
                    fCurrentPivot = afCCI(nCount)
                    nCurrentPivot = nCount
                    ' This do not affect signal generation but the plotting: If I have an uptrend and there appears an outside
                    ' pivot I want to avoid that someone tells me I bought here!
                    bInnerUp = True
                ElseIf afCCI(nCount) < fCurrentPivot - nPivotSense Then
                    fHighPivot3 = fHighPivot2
                    fHighPivot2 = fHighPivot1
                    fHighPivot1 = fCurrentPivot

                    nHighPivot3Bar = nHighPivot2Bar
                    nHighPivot2Bar = nHighPivot1Bar
                    nHighPivot1Bar = nCurrentPivot

                    nTrend = -1
                    fCurrentPivot = afCCI(nCount)
                    nCurrentPivot = nCount
                End If
            ElseIf nTrend < 0 Then
                ' This mirrors the uptrend case. A new low moves the running pivot, and a rise
                ' of more than nPivotSense above it confirms low pivot 1 and turns the trend
                ' up.
                If afCCI(nCount) < fCurrentPivot Then
                    fCurrentPivot = afCCI(nCount)
                    nCurrentPivot = nCount
                    ' This do not affect signal generation but the plotting: If I have an downtrend and there appears an outside
                    ' pivot I want to avoid that someone tells me I shortened here!
                    bInnerDown = True
                ElseIf afCCI(nCount) > fCurrentPivot + nPivotSense Then
                    fLowPivot3 = fLowPivot2
                    fLowPivot2 = fLowPivot1
                    fLowPivot1 = fCurrentPivot

                    nLowPivot3Bar = nLowPivot2Bar
                    nLowPivot2Bar = nLowPivot1Bar
                    nLowPivot1Bar = nCurrentPivot

                    nTrend = 1
                    fCurrentPivot = afCCI(nCount)
                    nCurrentPivot = nCount

                End If
            End If
            ' End find
        Next nCount
        '------------------------------------------------------------------------------
        ' Adjusting the CCI range
        If bPlot Then
            ' WealthLab uses +/-200 as "extreme" values
            For nBarPr = nStartRec To nEndRec
                ' Clipping comes after all signals, so signals and markers use unclipped
                ' values; only the plotted line is held to plus or minus 300.
                If afCCI(nBarPr) > 300 Then afCCI(nBarPr) = 300
                If afCCI(nBarPr) < -300 Then afCCI(nBarPr) = -300
            Next nBarPr
            oPlot.PlotFullScaleAuto(afStart, afEnd)

            ' Plotting signals
            ' Next we need to plot the signals defined above. 
            oPlot.PlotFullSignals(oSignals, afStart, afEnd)
            ' Plotting the indicator
            oPlot.PlotFullIndicator(nStartCalc, nEndRec, afCCI, anColor(0), anStyle(0), anWidth(0), afStart, afEnd)
        End If
    End Sub


#End Region

End Class
