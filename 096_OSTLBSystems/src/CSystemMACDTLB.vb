Imports System.Drawing
Imports OSIndi
Imports EldeLin
''' <summary>
''' MACD system with trendline-break patterns. MACD takes two indicator parameters, so the trendline
''' settings sit at slots 2 and 3 and the thresholds at 4 and 5. The fixed indices in New depend on
''' that layout.
''' </summary>
Public Class CSystemMACDTLB : Inherits CSystemBase

    ' the number of parameters used by the system to control its trading signal triggers
    '
    Private mnSystemParms, mnSystemLines As Integer

    ''' <summary>
    ''' These counts are read right after the PrepTLBParms call in New. That is the only call they
    ''' are passed to, so it must stay ahead of the totals.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ' start the list of default parameter values and constants used by the system
    '
    ' the parameters will distribute signals around the central value
    '
    Private Const mfLOWEST_VALUE As Single = -2.0#
    Private Const mfCENTER_VALUE As Single = 0.0#
    Private Const mfHIGHEST_VALUE As Single = 2.0#

    Private Const mfINCREMENT_VALUE As Single = 1.0#
    Private Const mfSHORT_ABOVE As Single = 0
    ''' <summary>
    ''' Both thresholds default to 0, the inner edge of their ranges. The ranges are 0 to 2 and -2
    ''' to 0 in steps of 1, giving three values each.
    ''' </summary>
    Private Const mfLONG_BELOW As Single = 0

    ' declare a private instance of the indicator to be used for the system
    '
    Private moInd As New CMACD
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()

        ' prepare the parameters that will be used to control signal generation
        '
        Dim nNumParms As Integer    ' the total number of parameters (system + indi)
        Dim nNumLines As Integer    ' the total number of lines (system + indi)

        Dim saParamName() As String
        Dim aenParamType() As enuParamType
        Dim afParamDefault() As Single
        Dim afParamIncrement() As Single
        Dim afMinimum() As Single
        Dim afMaximum() As Single
        Dim abOptimize() As Boolean
        Dim abDiscrete() As Boolean

        Dim sLineName() As String
        Dim aclrLineColor() As Color
        Dim aenLineStyle() As enuLineStyle

        Dim anParamGridCols() As Integer
        Dim aanParamDefault()() As Integer
        Dim aasParamDefault()() As String

        Dim stLine As structLines
        Dim stParm As structParms

        ' set the lines that will be used to display the value of the
        ' paramter across the price chart display
        '
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, stParm, stLine)

        OverrideEditableParameters(moTrendlines)

        ' determine the total number of parameters used by this trading system
        '
        nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        ReDim saParamName(nNumParms - 1)
        ReDim aenParamType(nNumParms - 1)
        ReDim afParamDefault(nNumParms - 1)
        ReDim afParamIncrement(nNumParms - 1)
        ReDim afMinimum(nNumParms - 1)
        ReDim afMaximum(nNumParms - 1)
        ReDim abOptimize(nNumParms - 1)
        ReDim abDiscrete(nNumParms - 1)

        ReDim aanParamDefault(nNumParms - 1)
        ReDim aasParamDefault(nNumParms - 1)
        ReDim anParamGridCols(nNumParms - 1)

        ' determine the total number of lines used by this trading system
        '
        nNumLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

        ReDim sLineName(nNumLines - 1)
        ReDim aclrLineColor(nNumLines - 1)
        ReDim aenLineStyle(nNumLines - 1)

        ' save the number of parameters used by this system
        ' NOTE: these parameters are defined by the definition
        ' of the indicator.
        '
        mnSystemParms = nNumParms - mnNumSystemParms
        ' With 6 parameters of which 2 belong to the system, mnSystemParms is 4, the slot of the
        ' first threshold.
        mnSystemLines = nNumLines - mnNumSystemLines

        ' set the system and indicator parameters
        '
        LoadParameters(moInd, moTrendlines, nNumParms, saParamName, aenParamType, afParamDefault, _
            afMinimum, afMaximum, abDiscrete, abOptimize, afParamIncrement, _
            aasParamDefault, aanParamDefault, anParamGridCols, stParm)


        ' set the lines to use for the system and the indicator
        '
        LoadLines(moInd, moTrendlines, nNumLines, sLineName, aclrLineColor, aenLineStyle, stLine)

        ' ok, we can now initialize the system and indicator
        ' parameters used by this trading system
        '

        ' indicator control
        '
        afParamDefault(0) = 12 : afMinimum(0) = 4 : afMaximum(0) = 16 : ' fast period
        ' The fast range 4 to 16 ends below the slow range 18 to 34, so any pair within range
        ' keeps fast shorter than slow.
        afParamDefault(1) = 26 : afMinimum(1) = 18 : afMaximum(1) = 34 : ' slow period

        ' trendline control
        '
        afParamDefault(2) = 7 : afMinimum(2) = 1 : afMaximum(2) = 7
        ' These overrides replace what LoadParameters left in the arrays, so they must stay after
        ' it and before InitializeParameters.
        afParamDefault(3) = 2 : afMinimum(3) = 2 : afMaximum(3) = 4

        ' signal filter control parameter(s) Setting
        '
        afParamDefault(4) = mfSHORT_ABOVE : afMinimum(4) = mfCENTER_VALUE : afMaximum(4) = mfHIGHEST_VALUE
        afParamDefault(5) = mfLONG_BELOW : afMinimum(5) = mfLOWEST_VALUE : afMaximum(5) = mfCENTER_VALUE

        ' set the inclusion/exclusion flag, if set to true it's a parameter to use in the analysis
        ' i.e., abOptimize(1) = True
        '
        abOptimize(0) = True : abOptimize(1) = True : abOptimize(2) = False : abOptimize(3) = False : abOptimize(4) = False : abOptimize(5) = False

        ' set the parameter increment range values
        '
        ' RULE
        ' the number must be a whole integer or represent a discrete value
        ' to enable to parameter generation grid to produce the correct values
        ' to rebuild accurately the parameters being optimized
        '
        afParamIncrement(0) = 4
        ' Both periods are optimised. Fast 4, 8, 12, 16 and slow 18, 22, 26, 30, 34 give 4 x 5 =
        ' 20 combinations, with the defaults 12 and 26 on the grid.
        afParamIncrement(1) = 4
        afParamIncrement(2) = 0 + mfINCREMENT_VALUE
        afParamIncrement(3) = 0 + mfINCREMENT_VALUE
        afParamIncrement(4) = 0 + mfINCREMENT_VALUE
        afParamIncrement(5) = 0 + mfINCREMENT_VALUE

        ' initialize the trading system object and it's default values
        ' this routine will execute neccessary services and create all the
        ' variables necessary for this trading system
        ' the trading system is set up for testing.
        '
        InitializeDescription(moInd.Name & "-" & moTrendlines.Name, "MAC-TLB", _
            CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description)
        ' This call receives the defaults only after every override above has been applied.
        InitializeParameters(nNumParms, saParamName, aenParamType, afParamDefault)

        ' set the display types used to render the lines used to display parameter settings
        ' on the top/sub-price chart
        '
        InitializeDisplaySettings(nNumLines, sLineName, aclrLineColor, aenLineStyle, Nothing)
        InitializeParameterDisplaySettings(afMinimum, afMaximum, abDiscrete, anParamGridCols, aanParamDefault, aasParamDefault)
        InitializeOptimization(afMinimum, afMaximum, afParamIncrement, abOptimize)

    End Sub

    ' compute the trading signals generated by this system
    '
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim afIndi() As Single = Nothing
        Dim oIndiPatterns() As CPatternBase.TypePatternResult
        Dim bPlotStaticLines As Boolean = False
        Dim bSetAlerts As Boolean = True

        ' assign the values of the parameters
        ' to the parameters used by the indicator
        '
        WriteParametersBack(Me, moInd, moTrendlines)

        ' set the control parameters for this trading system
        '
        Dim nBarStrength As Integer
        Dim nTolerancePct As Single, nDiscount As Single

        nBarStrength = moInd.ParameterValue(0)
        ' nBarStrength and nPeriods are the fast and slow periods from indicator slots 0 and 1.
        ' They are read after WriteParametersBack so they match the current settings.
        Dim nPeriods As Integer = moInd.ParameterValue(1)

        ' Here the offsets resolve to slots 4 and 5, the two thresholds.
        nTolerancePct = ParameterValue(mnSystemParms + 0)
        nDiscount = ParameterValue(mnSystemParms + 1)

        ' compute the indicator values that drives the system
        '
        If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrHigh, nBarStrength, nPeriods, afIndi) Then

            ' run the patterns identified by the indicator
            '
            oIndiPatterns = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afIndi)

            ' filter the indicator pivots to determine the trading signlas generated by this system
            '
            oIndiPatterns = FilterSignals(nStartRec, nEndRec, nTolerancePct, nDiscount, 0, bSetAlerts, oDP, afIndi, oIndiPatterns)

            ' save the signals to the system signal storage class
            '
            RecordSignals(oIndiPatterns, oDP, oSignals, afIndi)

        End If

    End Sub

    ' plot the system
    '
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' afFastAvg is filled only by the 9-bar average below and stays Nothing if that step is
        ' not reached.
        Dim afLeadIndi() As Single = Nothing, afFastAvg() As Single = Nothing

        Dim oIndiPatterns() As CPatternBase.TypePatternResult
        Dim bPlotStaticLines As Boolean

        ' These stay Nothing unless the second MACD pass and its average both succeed. PlotSignals
        ' receives them either way.
        Dim aflMin() As Single = Nothing, aflMax() As Single = Nothing

        Dim bSetAlerts As Boolean = True
        bPlotStaticLines = False

        ' we need to update the core properties of
        ' the indicator with the values stored in the parameters
        ' we then have to reset the values of the
        ' parameters to ensure that they are within
        ' the bounds of the new indicator configuration
        '
        ' assign the values of the parameters
        ' to the parameters used by the indicator
        '
        WriteParametersBack(Me, moInd, moTrendlines)
        ' Only the plot path syncs line settings.
        WriteLinesBack(Me, moInd, moTrendlines)

        ' set the control parameters for this trading system
        '
        Dim nBarStrength As Integer
        Dim nTolerancePct As Single, nDiscount As Single

        nBarStrength = moInd.ParameterValue(0)
        Dim nPeriods As Integer = moInd.ParameterValue(1)

        nTolerancePct = ParameterValue(mnSystemParms + 0)
        nDiscount = ParameterValue(mnSystemParms + 1)

        ' compute the indicator values that drives the system
        '
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            ' pick one parameter and check whether it's valid or not
        ElseIf oDP.NumRec <= 0 Then
            Exit Sub
        Else
            ' Signals come from MACD computed on the high prices, the same input CreateSignals
            ' uses, over all bars from 0 to NumRec - 1.
            If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrHigh, nBarStrength, nPeriods, afLeadIndi) Then

                ' run the patterns identified by the indicator
                '
                oIndiPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afLeadIndi)

                ' filter the indicator pivots to determine the trading signlas generated by this system
                '
                oIndiPatterns = FilterSignals(0, oDP.NumRec - 1, nTolerancePct, nDiscount, 0, bSetAlerts, oDP, afLeadIndi, oIndiPatterns)
                RecordSignals(oIndiPatterns, oDP, oSignals, afLeadIndi)

                ' This call recomputes afLeadIndi with MACD on high prices after the high-based
                ' signals have been recorded. The drawn lines and PlotSignals below see the
                ' same high-based series.
                If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrHigh, nBarStrength, nPeriods, afLeadIndi) Then

                    ' plot the moving average if necessary
                    '
                    If oIndicators.indExpMovAvg(0, oDP.NumRec, _
                        afLeadIndi, _
                        9, afFastAvg) Then

                    ' The bounds are taken from both the MACD and its 9-bar exponential average
                    ' and shared by both plots, so the two lines use one vertical scale.
                    aflMin = oIndicators.indMinArray(0, oDP.NumRec, afLeadIndi, afFastAvg)
                    aflMax = oIndicators.indMaxArray(0, oDP.NumRec, afLeadIndi, afFastAvg)

                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, _
                            afLeadIndi, _
                            manLineColor(0), manLineStyle(0), manLineWidth(0), _
                            aflMin, aflMax)

                    ' The average uses the second line's colour, style and width; slot 0 is the
                    ' MACD line.
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, _
                            afFastAvg, _
                            manLineColor(1), manLineStyle(1), manLineWidth(1), _
                            aflMin, aflMax)

                    ' This sets the panel scale from the same bounds the two lines were drawn
                    ' with.
                    oPlot.PlotFullScaleAuto(aflMin, aflMax)

                    End If

                End If

                ' plot the indicator signals
                '
                PlotSignals(oIndiPatterns, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afLeadIndi, aflMin, aflMax, False)


                If bPlotStaticLines Then PlotPivots(afLeadIndi, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, aflMin, aflMax, oIndicators)

            End If

        End If

    End Sub

End Class
