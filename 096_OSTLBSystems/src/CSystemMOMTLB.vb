Option Explicit On

Imports System.Drawing
Imports OSTLBSystems.modTLBSystemUtils
Imports EldeLin
Imports EldeLin.CEnumarations

''' <summary>
''' Momentum with trendline-break signals. It follows the stochastic system's layout and flow,
''' using the momentum series alone.
''' </summary>
Public Class CSystemMOMTLB

    Inherits CSystemBase

    'System specific constants
    Const mfLOWEST_VALUE As Single = 80
    ''' <summary>
    ''' Momentum is centred on 100, with thresholds from 80 to 120 in steps of 5. Both
    ''' thresholds default to 100.
    ''' </summary>
    Const mfCENTER_VALUE As Single = 100
    Const mfHIGHEST_VALUE As Single = 120
    Const mfINCREMENT_VALUE As Single = 5
    Const mfSHORT_ABOVE As Single = mfCENTER_VALUE
    Const mfLONG_BELOW As Single = mfCENTER_VALUE

    'Parameters positions
    Private mnSystemParms As Integer
    Private mnSystemLines As Integer
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    'System indicators
    Private moInd As New OSIndi.CMomentum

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

        ' For example, five parameters with two system ones give mnSystemParms = 3, matching
        ' Long above/Short below at 3 and 4.
        mnSystemParms = NParameters - mnNumSystemParms
        mnSystemLines = NLines - mnNumSystemLines

        Call LoadParameters(moInd, moTrendlines, NParameters, asParamNames, anParamTypes, _
                afDPValues, afMinValues, afMaxValues, abHideParams, abTrackParams, _
                afIncrements, asParamValues, afVoteValues, anVoteStyle, moParms)

        Call LoadLines(moInd, moTrendlines, NLines, asLineNames, aclrColors, alnStyles, moLines)

        'Set key parameter values
        afMinValues(0) = 6.0#    'periods
        ' These fixed indexes need at least five combined parameters.
        afMinValues(1) = 1.0#    'periods long
        afMinValues(2) = 2.0#    'Vote Line
        afMinValues(3) = 100.0#    'Long above
        afMinValues(4) = 80.0#    'Short below

        afMaxValues(0) = 38.0#
        afMaxValues(1) = 7.0#
        afMaxValues(2) = 4.0#
        afMaxValues(3) = 120.0#
        afMaxValues(4) = 100.0#

        afDPValues(0) = 14.0#
        afDPValues(1) = 7.0#
        afDPValues(2) = 2.0#
        afDPValues(3) = 100.0#
        afDPValues(4) = 100.0#

        abTrackParams(0) = True
        abTrackParams(1) = False
        abTrackParams(2) = False
        abTrackParams(3) = False
        abTrackParams(4) = False

        afIncrements(0) = 4.0#
        afIncrements(1) = 1.0#
        afIncrements(2) = 1.0#
        afIncrements(3) = 5.0#
        afIncrements(4) = 5.0#

        Dim sDescription As String
        Dim sName As String
        Dim sAbbv As String
        sName = moInd.Name & "-" & moTrendlines.Name
        sAbbv = "MOM-TLB"

        sDescription = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & _
            " - " & moTrendlines.Description

        Call InitializeDescription(sName, sAbbv, sDescription)
        Call InitializeParameters(NParameters, asParamNames, anParamTypes, afDPValues)
        Call InitializeDisplaySettings(NLines, asLineNames, aclrColors, alnStyles, Nothing)
        Call InitializeParameterDisplaySettings(afMinValues, afMaxValues, abHideParams, _
                    anVoteStyle, afVoteValues, asParamValues)
        ' Min and max double as the optimization range. Only the period is tracked: 6 to 38 by
        ' 4, nine values.
        Call InitializeOptimization(afMinValues, afMaxValues, afIncrements, abTrackParams)

    End Sub


    ''' <summary>
    ''' Momentum is built over all records from 0, so values before nStartRec exist. If it
    ''' fails, nothing is recorded. Signals are generated, then filtered, and only the filtered
    ''' list is recorded.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim afOsc() As Single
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
        Dim nMomPeriods As Integer
        ' The indicator call below passes mafParamValue(0), the system's first parameter, not
        ' this value.
        nMomPeriods = moInd.ParameterValue(0)
        fLongBelow = Me.ParameterValue(mnSystemParms + 0)
        fShortAbove = Me.ParameterValue(mnSystemParms + 1)

        'Create the indicator
        If oIndicators.indMomentum(0, oDP.NumRec, oDP.ArrClose(), CInt(mafParamValue(0)), afOsc) Then

            'Create the system signals
            aoSignal = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afOsc)

            'Filter the system signals
            aoSignal = FilterSignals(nStartRec, nEndRec, fLongBelow, fShortAbove, mfCENTER_VALUE, bSignalAtClose, oDP, afOsc, aoSignal)

            'Record the signals
            Call RecordSignals(aoSignal, oDP, oSignals, afOsc)

        End If

    End Sub

    ''' <summary>
    ''' Exits without drawing when the period is outside 1 to NumRec or the momentum fails.
    ''' Otherwise it records full-range signals before plotting.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim afOsc() As Single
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
        Dim nMomPeriods As Integer
        nMomPeriods = moInd.ParameterValue(0)
        fLongBelow = Me.ParameterValue(mnSystemParms + 0)
        fShortAbove = Me.ParameterValue(mnSystemParms + 1)

        'Check parameter validity
        If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

        'Check data length
        If oDP.NumRec <= 0 Then Exit Sub

        'Create the indicators used by the pattern
        If oIndicators.indMomentum(0, oDP.NumRec, oDP.ArrClose(), CInt(mafParamValue(0)), _
         afOsc) Then

            'Create the system signals
            'on the main indicator
            Dim afLow() As Single
            Dim afHigh() As Single
            Dim aoSignals() As CPatternBase.TypePatternResult

            'Get the data
            afLow = afOsc
            ' Both names refer to the afOsc array itself, not copies, so the momentum serves
            ' as both the low and the high series.
            afHigh = afOsc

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
