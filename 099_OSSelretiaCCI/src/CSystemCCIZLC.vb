#Region "Imports..."
Imports EldeLin
Imports System.Drawing
#End Region

''' <summary>
''' Short summary of system. This will be used to generate documentation of the system
''' </summary>
Public Class CSystemCCIZLC
    Inherits CSystemBase

    ''' <summary>
    ''' The system declares one plot, the CCI, and one parameter, CCI Periods, with a minimum of
    ''' 2. Every parameter array is dimensioned to 0, so each holds exactly the one slot counted
    ''' in InitializeParameters.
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

        sDescription = "The CCI Zero Line Crossover system generates signals when the CCI crosses the Zero Line"
        ReDim asPlotNames(0)
        asPlotNames(0) = "CCI"
        ReDim aLineColor(0)
        aLineColor(0) = Color.Black
        ReDim aLineStyle(0)
        aLineStyle(0) = enuLineStyle.enuLineStyleSolid
        ReDim aLineWidth(0)
        aLineWidth(0) = 1

        '/* Describing parameter properties below */
        ReDim asParamNames(0) ' Set dimension of array of parameter names here
        ReDim aeParamTypes(0) ' Set dimension of array of parameter types here
        ReDim aParamDefault(0) ' Set dimension of array of parameter default values here
        ReDim aParamMin(0) ' Set dimension of array of parameter min values here
        ReDim aParamMax(0) ' Set dimension of array of parameter max values here
        ReDim aParamResolution(0) ' Set dimension of array of parameter resolutions here
        ReDim aParamAdaptive(0) ' Set dimension of array of parameter default values here
        ReDim afDefaultPerformanceWeight(0)
        ReDim anStartExit(0)
        ' Please add description of parameters here
        asParamNames(0) = "CCI Periods"
        ' Please set parameter types here
        aeParamTypes(0) = enuParamType.enuParamTypeInteger
        ' Please set parameter default values here. 
        aParamDefault(0) = 14
        ' Please set minimum allowed values for parameters here
        aParamMin(0) = 2
        ' Please set maximum allowed values for parameters here
        aParamMax(0) = 100
        ' Please set  parameter resolutions here (lowest possible change)
        aParamResolution(0) = 2
        ' This parameter is only used for stepped optimization
        aParamAdaptive(0) = 100
        ' Default performance weight
        afDefaultPerformanceWeight(0) = 1
        '/* End of entering Parameter Values */

        ' Do not change the following calls!
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("CCI Zero Line Crossover", "CCI-ZLC", sDescription)
        InitializeDisplaySettings(1, asPlotNames, aLineColor, aLineStyle, aLineWidth)
        InitializeParameters(1, asParamNames, aeParamTypes, aParamDefault)
        InitializeParameterDisplaySettings(aParamMin, aParamMax)
        InitializeOptimization(aParamResolution, aParamAdaptive, afDefaultPerformanceWeight, anStartExit)

    End Sub

    ''' <summary>
    ''' Generates the signals over all records and plots them together with the indicator.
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
        ' No plot object is passed and bPlot is False. RunSignals touches oPlot only inside
        ' its bPlot branches, so the Nothing is never used.
        RunSignals(nStartRec, _
                    nEndRec, _
                    ParameterValue(0), _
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
        ' Warmup is the largest CCI period tested. The Single is converted to Integer with
        ' rounding, so 14 stays 14. RunSignals itself skips 2 * CCI Periods bars after
        ' nStartRec.
        Return afMaxParam(0)
    End Function

#Region "Private Shared Implementation..."

    ''' <summary>
    ''' Calculates the CCI, generates the signals on its zero line crossings and plots them if requested.
    ''' </summary>
    ''' <param name="oDP">Datapoint object, can be used to access price actions</param>
    ''' <param name="oSignals">Signal object, does not contain any signal yet, but can be used for bookkeeping</param>
    ''' <param name="oIndicators">Indicator library object</param>
    ''' <param name="oPlot">Plot Object</param>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                    ByVal nEndRec As Integer, _
                    ByVal nCCIPeriods As Integer, _
                    ByVal oDP As CNSDPBase, _
                    ByVal oSignals As CSignalsBase, _
                    ByVal oIndicators As CIndicatorLibBase, _
                    ByVal oPlot As CSystemPlotBase, _
                    ByVal bPlot As Boolean, _
                    ByVal anColor() As Integer, _
                    ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

        Dim afCCI(), afEnd(), afStart() As Single

        Dim nCount, nStartCalc As Integer
        Dim nBarPr As Integer
        Dim afHigh(), afLow(), afClose() As Single
        ' afStart and afEnd are indexed by absolute bar number, from 0 to nEndRec, like the
        ' price arrays.
        ReDim afStart(nEndRec), afEnd(nEndRec)

        ' Some variable used to deal with the length of the backtest 
        Dim nLength As Integer

        ' This counts bars from nStartRec to nEndRec inclusive, so start 100 and end 199 give
        ' 100.
        nLength = nEndRec - nStartRec + 1
        ' Avoiding function calls makes the code running faster. We are actually not really getting all the benefits here
        ' but this is an educational example....
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' Determining the startup bar
        nStartCalc = nStartRec + 2 * nCCIPeriods
        ' nStartCalc lies 2 * CCI Periods after nStartRec, e.g. 0 + 2 * 14 = 28. When it
        ' reaches nEndRec, no bar is left to test, so nothing is signalled or plotted. The run
        ' also ends with no signals and no plot when indCCI reports failure.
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
        For nCount = 0 To nStartCalc - 1
            ' This runs from bar 0 rather than nStartRec and flattens the warmup stretch for
            ' the plot. The signal loop never reads these bars, because its earliest read is
            ' nStartCalc.
            afCCI(nCount) = 0
        Next nCount

        ' This sets a fixed band of -300 to +300 for every bar. These are the same bounds the
        ' CCI is clipped to before plotting.
        For nCount = 0 To nEndRec
            afEnd(nCount) = 300
            afStart(nCount) = -300
        Next nCount
        '------------------------------------------------------------------------------
        ' End of pre computations. Starting to generate signals and plot them.

        ' Setting the first bar to look at. Do not look before this bar, this is very important
        For nCount = nStartCalc + 1 To nEndRec
            ' The loop starts one past nStartCalc, so nCount - 1 never falls into the zeroed
            ' warmup. Both sides of the test are strict, so a bar exactly at 0 breaks a cross:
            ' 5, 0, -3 gives no signal, and neither does 5 followed by 0.
            If afCCI(nCount - 1) > 0 And afCCI(nCount) < 0 Then ' Crossing below the ZLC
                ' To keep compatibility with WealthLab 4, I will use this procedure instead of the object itself
                ' The first parameter specifies the type. In our case a sell signal. To insert a buy you can either call
                ' .AddSignal(BaseLibrary.enuSignals.enuSignalsLong, nCount), or:
                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, nCount)

                ' Everything so far does not change between a backtest and a real time run. 
                ' Checking if we are actually running this as a system and not on a history
                If bPlot Then
                    ' Next we need to add the signals to the plot
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, nCount, afCCI(nCount) + 20, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                End If

                ' This is pretty straitforward, isn't it? The "bug" goes here: This does not take care of consecutive signals.
                ' But that's another issue....

            ElseIf afCCI(nCount - 1) < 0 And afCCI(nCount) > 0 Then ' Crossing above the ZLC

                ' Adding the signal
                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, nCount)

                ' Checking if we are actually running this as a system and not on a history
                If bPlot Then
                    ' Next we need to add the signals to the plot
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, nCount, afCCI(nCount) - 20, EldeLin.enuPCDChartZone.enuChartZonePlot1)
                End If

            End If
        Next nCount
        '------------------------------------------------------------------------------
        ' Adjusting the CCI range
        If bPlot Then
            ' WealthLab uses +/-200 as "extreme" values
            For nBarPr = 0 To nEndRec
                ' Clipping runs only when plotting and only after all signals are placed, so
                ' signals and marker positions use unclipped values. Clipping keeps the sign,
                ' so it could not move a zero crossing anyway.
                If afCCI(nBarPr) > 300 Then afCCI(nBarPr) = 300
                If afCCI(nBarPr) < -300 Then afCCI(nBarPr) = -300
            Next nBarPr
            ' Only the band arrays are passed here; the CCI values do not enter this call.
            oPlot.PlotFullScaleAuto(afStart, afEnd)

            ' Plotting signals
            ' Next we need to plot the signals defined above. 
            oPlot.PlotFullSignals(oSignals, afStart, afEnd)
            ' Plotting the indicator
            oPlot.PlotFullIndicator(nStartCalc, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), afStart, afEnd)
        End If
    End Sub


#End Region

End Class
