' Builds a trading system that runs a CCI indicator object and a trendline pattern object
' together, then filters the patterns they find by CCI level. The constructor sizes the parameter
' and line arrays from the two objects plus the system's own entries, puts the system entries
' last, and registers everything with the base class. CreateSignals and CreatePlot both pass
' parameters back to the two objects first, compute the CCI, and then run RunSignals,
' FilterSignals and RecordSignals in that order. CreatePlot also draws the results. The start
' indexes set once in the constructor are how the later calls find the system's own parameters and
' lines.
Imports EldeLin
Imports OSIndi
Imports System.Drawing

Public Class CSystemWCITLB
    Inherits CSystemBase

    ''' <summary>
    ''' Index of the first system parameter in the combined list. System parameters come after the
    ''' indicator and trendline parameters.
    ''' </summary>
    Private mnSystemParms As Integer
    ''' <summary>
    ''' Index of the first system line in the combined line list. CreatePlot uses it as the line
    ''' slot for pivot plotting.
    ''' </summary>
    Private mnSystemLines As Integer
    ''' <summary>
    ''' Counts of system parameters and lines, both filled by PrepTLBParms in the constructor.
    ''' </summary>
    Private mnNumSystemParms As Integer
    Private mnNumSystemLines As Integer

    'Construct system specific constants
    Private Const mfLOWEST_VALUE As Single = -100
    ''' <summary>
    ''' Handed to PrepTLBParms and also used as the centre level passed to FilterSignals.
    ''' </summary>
    Private Const mfCENTER_VALUE As Single = 0
    Private Const mfHIGHEST_VALUE As Single = 100
    Private Const mfINCREMENT_VALUE As Single = 20
    Private Const mfSHORT_ABOVE As Single = 80
    Private Const mfLONG_BELOW As Single = -80

    'Create indicator and trendline objects
    Private moInd As New CCCI
    Private moTrendlines As New CPatternTrendlines

    Public Sub New()

        'Initialize misc. parameters
        Dim nNumParams As Integer

        Dim sLabel As String
        Dim sSystemName As String
        Dim sDescription As String
        Dim oLine As modTLBSystemUtils.structLines
        Dim oSystemParms As modTLBSystemUtils.structParms

        'Prepare the system parameters and lines
        PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, _
            mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, _
            mnNumSystemLines, oSystemParms, oLine)

        ' Runs before the counts below are read, so NumUserParms includes whatever
        ' OverrideEditableParameters changes.
        Call OverrideEditableParameters(moTrendlines)

        'Calculate total number of parameters
        nNumParams = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms

        'Define arrays for misc. parameters
        Dim asParamLabel(nNumParams - 1) As String
        Dim aenParamType(nNumParams - 1) As enuParamType
        Dim afMaxParam(nNumParams - 1) As Single
        Dim afStepParam(nNumParams - 1) As Single
        Dim afDefaultParam(nNumParams - 1) As Single
        Dim abIsStaticParam(nNumParams - 1) As Boolean
        Dim abIsOptimizable(nNumParams - 1) As Boolean
        Dim afParamValue(nNumParams - 1) As Single
        ' Jagged arrays, so each parameter can carry its own integer and string list of
        ' sub-values.
        Dim anAllowedSubVals(nNumParams - 1)() As Integer
        Dim asAllowedSubVals(nNumParams - 1)() As String
        Dim anNumSubPlots(nNumParams - 1) As Integer

        'Calculate total number of lines
        Dim nTotalLines As Integer
        nTotalLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

        Dim asIndLineLabel(nTotalLines - 1) As String
        Dim anIndLineColor(nTotalLines - 1) As System.Drawing.Color
        Dim aenIndLineStyle(nTotalLines - 1) As enuLineStyle

        'Record the index where the system parameters and lines start
        mnSystemParms = nNumParams - mnNumSystemParms
        ' As with mnSystemParms above, the system entries sit at the end, so their start index is
        ' the total minus their count. For example, 7 parameters with 2 system ones give
        ' mnSystemParms = 5, and the filters are then read from ParameterValue(5) and
        ' ParameterValue(6).
        mnSystemLines = nTotalLines - mnNumSystemLines

        'Load indicator arrays from indicator objects
        LoadParameters(moInd, moTrendlines, nNumParams, asParamLabel, aenParamType, _
            afDefaultParam, afMaxParam, afStepParam, abIsStaticParam, abIsOptimizable, _
            afParamValue, asAllowedSubVals, anAllowedSubVals, anNumSubPlots, oSystemParms)
        ' The system entries must land at mnSystemParms and mnSystemLines, or the reads in
        ' CreateSignals and CreatePlot will pick up the wrong values.
        LoadLines(moInd, moTrendlines, nTotalLines, asIndLineLabel, anIndLineColor, aenIndLineStyle, oLine)

        'Load system arrays
        afMaxParam(0) = 6
        afMaxParam(1) = 1
        afMaxParam(2) = 2
        afMaxParam(3) = 0
        afMaxParam(4) = -100

        afStepParam(0) = 38
        afStepParam(1) = 7
        afStepParam(2) = 4
        afStepParam(3) = 100

        afStepParam(4) = 0
        afDefaultParam(0) = 14
        afDefaultParam(1) = 7
        afDefaultParam(2) = 2
        afDefaultParam(3) = 80
        afDefaultParam(4) = -80

        abIsOptimizable(0) = True
        abIsOptimizable(1) = False
        abIsOptimizable(2) = False
        abIsOptimizable(3) = False
        abIsOptimizable(4) = False

        afParamValue(0) = 4
        afParamValue(1) = 1
        afParamValue(2) = 1
        afParamValue(3) = 20
        afParamValue(4) = 20

        sSystemName = "Selretia " & moInd.Name & "-" & moTrendlines.Name
        sLabel = "WCI-TLB"
        sDescription = "Selretia " & CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description

        ' InitializeOptimization reuses afMaxParam and afStepParam as its maximum and step arrays.
        Call InitializeDescription(sSystemName, sLabel, sDescription)
        Call InitializeParameters(nNumParams, asParamLabel, aenParamType, afDefaultParam)
        Call InitializeDisplaySettings(nTotalLines, asIndLineLabel, anIndLineColor, aenIndLineStyle, Nothing)
        Call InitializeParameterDisplaySettings(afMaxParam, afStepParam, abIsStaticParam, anNumSubPlots, anAllowedSubVals, asAllowedSubVals)
        Call InitializeOptimization(afMaxParam, afStepParam, afParamValue, abIsOptimizable)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        'Initialize misc. parameters
        Dim afCCI() As Single
        Dim aenPattern() As CPatternBase.TypePatternResult
        Dim bPlot As Boolean
        Dim bReverse As Boolean

        bPlot = False

        'Enable reversing or non-reversing of long and short signals
        bReverse = True
        ' Called before moInd and moTrendlines are read or passed on, so they work with what
        ' WriteParametersBack leaves in them.
        Call WriteParametersBack(Me, moInd, moTrendlines)

        'Implement miscellaneous parameters
        Dim nMovAvgPeriods As Integer
        nMovAvgPeriods = moInd.ParameterValue(0)
        Dim fFilterLongBelow As Single
        Dim fFilterShortAbove As Single

        'Load system parameters
        fFilterShortAbove = ParameterValue(mnSystemParms + 0)
        fFilterLongBelow = ParameterValue(mnSystemParms + 1)

        ' The CCI is computed over all NumRec records, not only nStartRec to nEndRec, with
        ' mafParamValue(0) as its period. Patterns are found, filtered against the two levels and
        ' the centre, and recorded only when indCCI returns True. If it fails, no signals are
        ' added.
        If oIndicators.indCCI(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(0), afCCI) Then
            aenPattern = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afCCI)
            aenPattern = FilterSignals(nStartRec, nEndRec, fFilterShortAbove, fFilterLongBelow, mfCENTER_VALUE, bReverse, oDP, afCCI, aenPattern)
            Call RecordSignals(aenPattern, oDP, oSignals, afCCI)
        End If

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        'Initialize misc. params
        Dim bPlot As Boolean
        Dim afCCI() As Single
        Dim aenPattern() As CPatternBase.TypePatternResult

        bPlot = True
        Dim bPlotPivots As Boolean
        bPlotPivots = False

        Call WriteParametersBack(Me, moInd, moTrendlines)
        ' Only the plot path also passes the line settings back, because it draws with them.
        Call WriteLinesBack(Me, moInd, moTrendlines)

        'Implement miscellaneous parameters
        Dim nMovAvgPeriods As Integer
        nMovAvgPeriods = moInd.ParameterValue(0)
        Dim fFilterLongBelow As Single
        Dim fFilterShortAbove As Single
        Dim adClose() As Single
        Dim adOpen() As Single

        'Load system parameters
        fFilterShortAbove = Me.ParameterValue(mnSystemParms + 0)
        fFilterLongBelow = Me.ParameterValue(mnSystemParms + 1)

        ' Returns without drawing if the indicator period is not between 1 and NumRec, or if there
        ' are no records.
        If moInd.ParameterValue(0) <= 0 Or _
            moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub

        If oDP.NumRec <= 0 Then Exit Sub

        If oIndicators.indCCI(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(0), afCCI) Then
            ' Arrays are reference types, so adOpen and adClose are the same array as afCCI, not
            ' copies. The plotting calls therefore receive CCI values as their open and close
            ' series.
            adOpen = afCCI
            adClose = afCCI
            ' Runs over every record, 0 to NumRec - 1, and passes oPlot and True where
            ' CreateSignals passes Nothing and False.
            aenPattern = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afCCI)
            aenPattern = FilterSignals(0, oDP.NumRec - 1, fFilterShortAbove, fFilterLongBelow, mfCENTER_VALUE, bPlot, oDP, afCCI, aenPattern)
            Call RecordSignals(aenPattern, oDP, oSignals, afCCI)
            Call moInd.Plot(oDP, oIndicators, oPlot, Nothing)
            Call PlotSignals(aenPattern, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afCCI, adOpen, adClose, False)
            ' bPlotPivots is set False above, so pivots are not drawn.
            If bPlotPivots Then
                Call PlotPivots(afCCI, moTrendlines.ParameterValue(0), _
                   mnSystemLines, mnSystemLines, oPlot, _
                    oDP, manLineColor, manLineStyle, manLineWidth, adOpen, adClose, _
                    oIndicators)

            End If
        End If

    End Sub
End Class
