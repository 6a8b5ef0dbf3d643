Option Explicit On

Imports System.Drawing
Imports OSTLBSystems.modTLBSystemUtils
Imports EldeLin
Imports EldeLin.CEnumarations

''' <summary>
''' Stochastic oscillator with trendline-break signals. Parameters and lines come first from the
''' indicator, then the trendlines, then the system itself.
''' </summary>
Public Class CSystemStochasticsTLB

    Inherits CSystemBase

    'System specific constants
    Const mfLOWEST_VALUE As Single = 0
    ''' <summary>
    ''' The oscillator scale runs 0 to 100 in steps of 10, and both thresholds default to the
    ''' center, 50.
    ''' </summary>
    Const mfCENTER_VALUE As Single = 50
    Const mfHIGHEST_VALUE As Single = 100
    Const mfINCREMENT_VALUE As Single = 10
    Const mfSHORT_ABOVE As Single = mfCENTER_VALUE
    Const mfLONG_BELOW As Single = mfCENTER_VALUE

    'Parameters positions
    Private mnSystemParms As Integer
    ''' <summary>
    ''' These hold the first index of the system's own parameters and lines within the combined
    ''' lists.
    ''' </summary>
    Private mnSystemLines As Integer
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    'System indicators
    Private moInd As New OSIndi.CStochastics

    'Pattern-independent parameters
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()

        Dim moLines As structLines
        Dim moParms As structParms

        'Prepare TLB parameters
        Call PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, _
            mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, _
            mnNumSystemParms, mnNumSystemLines, moParms, moLines)

        'Additional adjustment to ParameterInfo collection
        'if required
        Call OverrideEditableParameters(moTrendlines)

        'Initialize the system arrays
        Dim NParameters As Integer = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
        Dim NLines As Integer = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
        Dim asParamNames(NParameters - 1) As String
        Dim anParamTypes(NParameters - 1) As enuParamType
        Dim afDPValues(NParameters - 1) As Single
        Dim afMinValues(NParameters - 1) As Single
        Dim afMaxValues(NParameters - 1) As Single
        Dim abHideParams(NParameters - 1) As Boolean
        Dim abTrackParams(NParameters - 1) As Boolean
        Dim afIncrements(NParameters - 1) As Single
        Dim asParamValues(NParameters - 1)() As String
        Dim afVoteValues(NParameters - 1)() As Integer
        Dim anVoteStyle(NParameters - 1) As Integer
        Dim asLineNames(NLines - 1) As String
        Dim aclrColors(NLines - 1) As Color
        Dim alnStyles(NLines - 1) As enuLineStyle

        ' For example, seven parameters with two system ones give mnSystemParms = 5, the Long
        ' above/Short below slots set below.
        mnSystemParms = NParameters - mnNumSystemParms
        mnSystemLines = NLines - mnNumSystemLines

        Call LoadParameters(moInd, moTrendlines, NParameters, asParamNames, anParamTypes, _
            afDPValues, afMinValues, afMaxValues, abHideParams, abTrackParams, _
            afIncrements, asParamValues, afVoteValues, anVoteStyle, moParms)

        Call LoadLines(moInd, moTrendlines, NLines, asLineNames, aclrColors, alnStyles, moLines)

        'Set key parameter values
        afMinValues(0) = 3.0#
        ' These fixed indexes need at least seven combined parameters, and they overwrite what
        ' LoadParameters set for 0 to 6.
        afMinValues(1) = 2.0#
        afMinValues(2) = 2.0#
        afMinValues(3) = 1.0#
        afMinValues(4) = 2.0#    'Vote Line
        afMinValues(5) = 50.0#   'Long above
        afMinValues(6) = 0.0#    'Short below

        afMaxValues(0) = 21.0#
        afMaxValues(1) = 4.0#
        afMaxValues(2) = 4.0#
        afMaxValues(3) = 7.0#
        afMaxValues(4) = 4.0#
        afMaxValues(5) = 100.0#
        afMaxValues(6) = 50.0#

        afDPValues(0) = 13.0#
        afDPValues(1) = 3.0#
        afDPValues(2) = 3.0#
        afDPValues(3) = 7.0#
        afDPValues(4) = 2.0#
        afDPValues(5) = 50.0#
        afDPValues(6) = 50.0#

        abTrackParams(0) = True
        abTrackParams(1) = False
        abTrackParams(2) = False
        abTrackParams(3) = False
        abTrackParams(4) = False
        abTrackParams(5) = False
        abTrackParams(6) = False

        afIncrements(0) = 3.0#
        afIncrements(1) = 1.0#
        afIncrements(2) = 4.0#
        afIncrements(3) = 1.0#
        afIncrements(4) = 1.0#
        afIncrements(5) = 10.0#
        afIncrements(6) = 10.0#

        Dim sDescription As String
        Dim sName As String
        Dim sAbbv As String
        sName = moInd.Name & "-" & moTrendlines.Name
        sAbbv = "STO-TLB"

        ' Falls back to the indicator name when its description is empty.
        sDescription = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & _
            " - " & moTrendlines.Description

        Call InitializeDescription(sName, sAbbv, sDescription)
        Call InitializeParameters(NParameters, asParamNames, anParamTypes, afDPValues)
        Call InitializeDisplaySettings(NLines, asLineNames, aclrColors, alnStyles, Nothing)
        Call InitializeParameterDisplaySettings(afMinValues, afMaxValues, abHideParams, _
                    anVoteStyle, afVoteValues, asParamValues)
        ' Min and max double as the optimization start and end. Only parameter 0 is tracked: 3
        ' to 21 by 3, seven values.
        Call InitializeOptimization(afMinValues, afMaxValues, afIncrements, abTrackParams)

    End Sub


    ''' <summary>
    ''' The stochastic is built over all records from 0, so lookback data before nStartRec
    ''' exists. If it fails, nothing is recorded. Signals are then generated, filtered against
    ''' the thresholds and center, and only the filtered list is recorded.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim afOsc() As Single
        Dim afSignalLine() As Single
        Dim aoSignal() As CPatternBase.TypePatternResult
        Dim bIsOpenPrice As Boolean = False
        Dim bSignalAtClose As Boolean = True

        'Save parameters to indicator, pattern and trendlines
        Call WriteParametersBack(Me, moInd, moTrendlines)

        'Set the position of system parameters, depending on which of them are
        'defined as number and which of them as slider. 
        'They can be read
        'in as scalar values. Make sure that there are no conflicts 
        Dim fLongBelow As Single
        Dim fShortAbove As Single
        ' Read after WriteParametersBack, so the indicator holds the system's current values.
        Dim nTSFPeriods As Integer = moInd.ParameterValue(0)
        Dim nK As Integer = moInd.ParameterValue(1)
        Dim nD As Integer = moInd.ParameterValue(2)
        ' The thresholds sit at mnSystemParms + 0 and + 1, after the indicator and trendline
        ' parameters.
        fLongBelow = Me.ParameterValue(mnSystemParms + 0)
        fShortAbove = Me.ParameterValue(mnSystemParms + 1)

        'Create the indicator
        If Not oIndicators.indStochastic(0, oDP.NumRec, _
            oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
            nTSFPeriods, nK, nD, _
            afOsc, afSignalLine) Then Exit Sub

        'Create the system signals
        aoSignal = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afOsc)

        'Filter the system signals
        aoSignal = FilterSignals(nStartRec, nEndRec, fLongBelow, fShortAbove, mfCENTER_VALUE, bSignalAtClose, oDP, afOsc, aoSignal)

        'Record the signals
        Call RecordSignals(aoSignal, oDP, oSignals, afOsc)

    End Sub

    ''' <summary>
    ''' Records full-range signals, then draws the indicator, the signals and optionally the
    ''' pivots. Exits without drawing if any of the three periods is outside 1 to NumRec or the
    ''' stochastic fails.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim afOsc() As Single
        Dim afSignalLine() As Single
        Dim bSignalAtClose As Boolean = True
        Dim bDisplayPivots As Boolean = False  'Whether to display the trendline pivots

        'Save parameters to indicator, pattern and trendlines
        Call WriteParametersBack(Me, moInd, moTrendlines)

        'Save lines's properties to indicator, pattern and trendlines
        Call WriteLinesBack(Me, moInd, moTrendlines)

        'Set the position of system parameters, depending on which of them are
        'defined as number and which of them as slider. 
        'They can be read
        'in as scalar values. Make sure that there are no conflicts 
        Dim fLongBelow As Single
        Dim fShortAbove As Single
        Dim nK As Integer
        Dim nD As Integer
        Dim nTSFPeriods As Integer
        nTSFPeriods = moInd.ParameterValue(0)
        nK = moInd.ParameterValue(1)
        nD = moInd.ParameterValue(2)
        fLongBelow = Me.ParameterValue(mnSystemParms + 0)
        fShortAbove = Me.ParameterValue(mnSystemParms + 1)

        'Check parameter validity
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Or _
             moInd.ParameterValue(1) <= 0 Or moInd.ParameterValue(1) > oDP.NumRec Or _
             moInd.ParameterValue(2) <= 0 Or moInd.ParameterValue(2) > oDP.NumRec Then Exit Sub

        'Check data length
        If oDP.NumRec <= 0 Then Exit Sub

        'Create the indicators used by the pattern
        If oIndicators.indStochastic(0, oDP.NumRec, _
            oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
            nTSFPeriods, nK, nD, _
            afOsc, afSignalLine) Then

            'Create the system signals
            'on the main indicator
            Dim afLow() As Single
            Dim afHigh() As Single
            Dim aoSignals() As CPatternBase.TypePatternResult

            'Get the data
            afLow = oIndicators.indMinArray(0, oDP.NumRec, afOsc, afSignalLine)
            ' afLow and afHigh combine the oscillator with its signal line and serve as the
            ' low and high series for signal and pivot plotting.
            afHigh = oIndicators.indMaxArray(0, oDP.NumRec, afOsc, afSignalLine)

            'Run the signals 
            aoSignals = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afOsc)

            'Filter the system signals
            aoSignals = FilterSignals(0, oDP.NumRec - 1, fLongBelow, fShortAbove, mfCENTER_VALUE, bSignalAtClose, oDP, afOsc, aoSignals)

            'Record the signals
            Call RecordSignals(aoSignals, oDP, oSignals, afOsc)

            'Plot the indicator
            Call moInd.Plot(oDP, oIndicators, oPlot, Nothing)

            'Plot the signals
            Call PlotSignals(aoSignals, oDP, oSignals, oIndicators, oPlot, True, _
                moTrendlines, moInd, afOsc, afLow, afHigh, False)

            'Plot the trendline pivot points
            If bDisplayPivots Then
                ' Never reached while bDisplayPivots stays False.
                Call PlotPivots(afOsc, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, _
                    oPlot, oDP, manLineColor, manLineStyle, manLineWidth, afLow, afHigh, oIndicators)
            End If

        End If
    End Sub
End Class
