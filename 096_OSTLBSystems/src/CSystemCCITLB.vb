Imports System.Drawing
Imports OSIndi
Imports EldeLin

''' <summary>
''' Commodity channel index system with trendline-break patterns. Parameters are laid out in this
''' order: the indicator first, then the trendline settings, then the two system thresholds last.
''' The fixed indices in New and the mnSystemParms offset both depend on that order.
''' </summary>
Public Class CSystemCCITLB : Inherits CSystemBase

    ' the number of parameters used by the system to control its trading signal triggers
    '
    Private mnSystemParms, mnSystemLines As Integer

    ''' <summary>
    ''' These counts of system-owned parameters and lines are read right after the PrepTLBParms call
    ''' in New. That is the only call they are passed to, so it must stay ahead of the totals.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    ' start the list of default parameter values and constants used by the system
    '
    ' the parameters will distribute signals around the central value
    '
    Private Const mfLOWEST_VALUE As Single = -100.0#
    Private Const mfCENTER_VALUE As Single = 0.0#
    Private Const mfHIGHEST_VALUE As Single = 100.0#

    Private Const mfINCREMENT_VALUE As Single = 20.0#
    ''' <summary>
    ''' The threshold defaults sit on multiples of the 20 step, so 80 and -80 are reachable values
    ''' in the 0 to 100 and -100 to 0 ranges.
    ''' </summary>
    Private Const mfSHORT_ABOVE As Single = 80.0#
    Private Const mfLONG_BELOW As Single = -80.0#

    ' declare a private instance of the indicator to be used for the system
    '
    Private moInd As New CCCI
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
        ' An upper bound of nNumParms - 1 gives exactly nNumParms slots, one per parameter across
        ' the indicator, trendlines and system.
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
        ' mnSystemParms is the index of the first system parameter. With 5 parameters of which 2
        ' belong to the system it is 3, so the thresholds are read at slots 3 and 4. mnSystemLines
        ' is the same offset for lines.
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
        afParamDefault(0) = 14 : afMinimum(0) = 6 : afMaximum(0) = 38 ' indicator period

        ' trendline control
        '
        afParamDefault(1) = 7 : afMinimum(1) = 1 : afMaximum(1) = 7
        ' These overrides replace whatever LoadParameters left in the arrays, so they must stay
        ' after that call and before InitializeParameters.
        afParamDefault(2) = 2 : afMinimum(2) = 2 : afMaximum(2) = 4

        ' signal filter control parameter(s) Setting
        '
        afParamDefault(3) = mfSHORT_ABOVE : afMinimum(3) = mfCENTER_VALUE : afMaximum(3) = mfHIGHEST_VALUE
        ' The two threshold ranges meet at mfCENTER_VALUE, with the short side above it and the
        ' long side below, so they never overlap.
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
        ' Only slot 0 is optimised, so the period grid is 6, 10, 14, ..., 38, nine runs, with the
        ' default 14 on it.
        afParamIncrement(1) = 1
        afParamIncrement(2) = 1
        afParamIncrement(3) = 0 + mfINCREMENT_VALUE
        afParamIncrement(4) = 0 + mfINCREMENT_VALUE

        ' initialize the trading system object and it's default values
        ' this routine will execute neccessary services and create all the
        ' variables necessary for this trading system
        ' the trading system is set up for testing.
        '
        InitializeDescription(moInd.Name & "-" & moTrendlines.Name, "CCI-TLB", _
            CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description)
        ' This call receives the defaults only after every override above has been applied.
        InitializeParameters(nNumParms, saParamName, aenParamType, afParamDefault)

        ' set the display types used to render the lines used to display parameter settings
        ' on the top/sub-price chart
        '
        InitializeDisplaySettings(nNumLines, sLineName, aclrLineColor, aenLineStyle, Nothing)
        InitializeParameterDisplaySettings(afMinimum, afMaximum, abDiscrete, anParamGridCols, aanParamDefault, aasParamDefault)
        ' The increments and optimise flags set above take effect here.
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
        ' Slots mnSystemParms + 0 and + 1 are the short and long thresholds set at indices 3 and 4
        ' in New.
        nTolerancePct = ParameterValue(mnSystemParms + 0)
        nDiscount = ParameterValue(mnSystemParms + 1)

        ' compute the indicator values that drives the system
        '
        If oIndicators.indCCI(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), afIndi) Then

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
        ' The plot path also syncs line settings because it draws; CreateSignals leaves them as
        ' they are.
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
            ' Unlike CreateSignals, this path ignores any start or end record. It runs from bar 0
            ' to NumRec - 1 and records signals for the whole series.
            If oIndicators.indCCI(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), afLeadIndi) Then

                ' Arrays are reference types, so afFastAvg and afLagIndi are the same array as
                ' afLeadIndi, not copies. PlotSignals therefore gets the indicator itself in all
                ' three slots.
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
