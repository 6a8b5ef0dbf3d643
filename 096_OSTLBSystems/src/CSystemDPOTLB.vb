Imports System.Drawing
Imports OSIndi
Imports EldeLin

''' <summary>
''' Detrended price oscillator system with trendline-break patterns. The indicator period is at slot
''' 0, the trendline settings at 1 and 2, and the thresholds last at 3 and 4. The fixed indices in
''' New depend on that layout.
''' </summary>
Public Class CSystemDPOTLB : Inherits CSystemBase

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
    Private Const mfCENTER_VALUE As Single = 0.0#
    Private Const mfLOWEST_VALUE As Single = -5.0#
    Private Const mfHIGHEST_VALUE As Single = 5.0#

    Private Const mfINCREMENT_VALUE As Single = 1.0#
    Private Const mfSHORT_ABOVE As Single = 0
    ''' <summary>
    ''' Both thresholds default to the center value 0, the inner edge of their ranges. The ranges
    ''' are 0 to 5 and -5 to 0 in steps of 1, six values each.
    ''' </summary>
    Private Const mfLONG_BELOW As Single = 0

    ' declare a private instance of the indicator to be used for the system
    '
    Private moInd As New CDetrendedPriceOscillator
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
        ' An upper bound of nNumParms - 1 gives exactly one slot per parameter.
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
        ' This is the offset of the first system line. mnSystemParms above is the matching offset
        ' for parameters, for example 3 when there are 5 parameters and 2 belong to the system.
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
        afParamDefault(0) = 20 : afMinimum(0) = 6 : afMaximum(0) = 38 ' indicator period

        ' trendline control
        '
        afParamDefault(1) = 7 : afMinimum(1) = 1 : afMaximum(1) = 7
        ' These overrides replace what LoadParameters left in the arrays, so they must stay after
        ' that call and before InitializeParameters.
        afParamDefault(2) = 2 : afMinimum(2) = 2 : afMaximum(2) = 4

        ' signal filter control parameter(s) Setting
        '
        afParamDefault(3) = mfSHORT_ABOVE : afMinimum(3) = mfCENTER_VALUE : afMaximum(3) = mfHIGHEST_VALUE
        ' The short range sits above mfCENTER_VALUE and the long range below it, so the two never
        ' overlap.
        afParamDefault(4) = mfLONG_BELOW : afMinimum(4) = mfLOWEST_VALUE : afMaximum(4) = mfCENTER_VALUE

        '
        ' set the inclusion/exclusion flag, if set to true it's a parameter to use in the analysis
        ' i.e., abOptimize(1) = True
        '
        abOptimize(0) = True : abOptimize(1) = False : abOptimize(2) = False : abOptimize(3) = False : abOptimize(4) = False

        ' set the parameter increment range values
        '
        ' RULE
        ' the number must be a whole integer or represent a discrete value
        ' to enable to parameter generation grid to produce the correct values
        ' to rebuild accurately the parameters being optimized
        '
        afParamIncrement(0) = 4
        ' Only slot 0 is optimised, sweeping the period 6, 10, ..., 38 in nine runs. These steps
        ' are tied to mfINCREMENT_VALUE, so changing that constant also changes the trendline
        ' steps, not only the threshold steps.
        afParamIncrement(1) = 0 + mfINCREMENT_VALUE
        afParamIncrement(2) = 0 + mfINCREMENT_VALUE
        afParamIncrement(3) = 0 + mfINCREMENT_VALUE
        afParamIncrement(4) = 0 + mfINCREMENT_VALUE

        ' initialize the trading system object and it's default values
        ' this routine will execute neccessary services and create all the
        ' variables necessary for this trading system
        ' the trading system is set up for testing.
        '
        InitializeDescription(moInd.Name & "-" & moTrendlines.Name, "DPO-TLB", _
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

        ' nBarStrength is the period passed to the oscillator below. WriteParametersBack must run
        ' before this read so the value is current.
        nBarStrength = moInd.ParameterValue(0)
        ' Slots mnSystemParms + 0 and + 1 are the short and long thresholds set at indices 3 and 4
        ' in New.
        nTolerancePct = ParameterValue(mnSystemParms + 0)
        nDiscount = ParameterValue(mnSystemParms + 1)

        ' compute the indicator values that drives the system
        '
        If oIndicators.indDetrendedPriceOscillator(0, oDP.NumRec, oDP.ArrClose, nBarStrength, afIndi) Then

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

        Dim afLeadIndi() As Single = Nothing, afLagIndi() As Single, afFastAvg() As Single

        Dim oIndiPatterns() As CPatternBase.TypePatternResult
        Dim bPlotStaticLines As Boolean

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
        ' Only the plot path syncs line settings; CreateSignals leaves them as they are.
        WriteLinesBack(Me, moInd, moTrendlines)

        ' set the control parameters for this trading system
        '
        Dim nBarStrength As Integer
        Dim nTolerancePct As Single, nDiscount As Single

        nBarStrength = moInd.ParameterValue(0)
        nTolerancePct = ParameterValue(mnSystemParms + 0)
        nDiscount = ParameterValue(mnSystemParms + 1)

        ' compute the indicator values that drives the system
        '
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then
            ' pick one parameter and check whether it's valid or not
        ElseIf oDP.NumRec <= 0 Then
            Exit Sub
        Else
            ' This path runs from bar 0 to NumRec - 1 whatever range CreateSignals was given, so
            ' signals are recorded for the whole series.
            If oIndicators.indDetrendedPriceOscillator(0, oDP.NumRec, oDP.ArrClose, nBarStrength, afLeadIndi) Then

                ' Arrays are reference types, so afFastAvg and afLagIndi share afLeadIndi's
                ' storage. PlotSignals therefore gets the oscillator itself in all three slots.
                afFastAvg = afLeadIndi
                afLagIndi = afLeadIndi

                ' run the patterns identified by the indicator
                '
                oIndiPatterns = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afLeadIndi)

                ' filter the indicator pivots to determine the trading signlas generated by this system
                '
                oIndiPatterns = FilterSignals(0, oDP.NumRec - 1, nTolerancePct, nDiscount, 0, bSetAlerts, oDP, afLeadIndi, oIndiPatterns)
                RecordSignals(oIndiPatterns, oDP, oSignals, afLeadIndi)

                moInd.Plot(oDP, oIndicators, oPlot, Nothing)

                ' plot the indicator signals
                '
                PlotSignals(oIndiPatterns, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afLeadIndi, afFastAvg, afLagIndi, False)

                If bPlotStaticLines Then PlotPivots(afLeadIndi, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, afFastAvg, afLagIndi, oIndicators)

            End If

        End If

    End Sub

End Class
