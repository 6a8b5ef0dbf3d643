''' <summary>
''' Finds support/resistance patterns with a fixed-setting pattern finder and turns each qualifying
''' pattern into a long or short signal on the price plot. CreatePlot runs CreateSignals over every
''' record. CreateSignals gets two per-record arrays from GetRTFilters and keeps a pattern only when
''' it spans more than five records, the ask/bid ratio just before its end is below the "Range Size"
''' parameter, and the afAccdDvg value at its end is zero. The constructor registers that one
''' parameter with its display range and optimization grid.
''' </summary>
Public Class CSystemRTBreakaway
Inherits EldeLin.CSystemBase
'##############################################################################################################################################################
Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
'**************************************************************************************************************************************************************
'Purpose: Returns warmpup period for calculations
'Inputs:   afMaxParm() - Array of maximum parameter values
'Outputs:  None
'**************************************************************************************************************************************************************
    WarmupPeriod = 14
End Function
'##############################################################################################################################################################
Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
'**************************************************************************************************************************************************************
'Purpose: This function creates trading signals for systems that are based on realtime and on price alone.
'Inputs:  lEndRec - Last record on chart
'Outputs: None
'**************************************************************************************************************************************************************
    Dim oSupRes As New CPatternSupportResistance, afAccdDvg() As Single, afAskBidRatio() As Single
    Dim aoSupportResistance() As EldeLin.CPatternBase.TypePatternResult, i As Integer, lIndex As Integer

    ' These are fixed settings for the pattern finder and do not follow this system's own
    ' parameter, so optimizing "Range Size" changes only the ask/bid filter below.
    oSupRes.ParameterValue(0) = 7
    oSupRes.ParameterValue(1) = 0
    oSupRes.ParameterValue(2) = 0.5
    oSupRes.ParameterValue(3) = 6
    oSupRes.ParameterValue(4) = 78
    oSupRes.ParameterValue(5) = 6
    oSupRes.ParameterValue(6) = -1
    oSupRes.ParameterValue(7) = 0
    oSupRes.ParameterValue(9) = -1

    ' Patterns are searched only from lStartRec through lEndRec.
    aoSupportResistance = oSupRes.FindPatterns(oDP, oIndicators, aoSupportResistance, lStartRec, lEndRec)

    ' An empty or missing result ends the routine before the filter arrays are fetched.
    If aoSupportResistance Is Nothing OrElse aoSupportResistance.Length <= 0 Then Exit Sub

    ' GetRTFilters fills the two arrays, indexed by record number; if it returns False no signals
    ' are added.
    If Not GetRTFilters(lEndRec, oDP, oIndicators, afAccdDvg, afAskBidRatio) Then Exit Sub

    For i = 0 To aoSupportResistance.Length - 1
        lIndex = oDP.FindRecordByDate(aoSupportResistance(i).dEndDate)

        ' Pattern dates are mapped back to record numbers, and a negative end index skips the
        ' pattern. The span must exceed five records: a pattern from 100 to 105 gives 5 and is
        ' dropped, while one ending at 106 gives 6 and is kept.
        If lIndex >= 0 AndAlso lIndex - oDP.FindRecordByDate(aoSupportResistance(i).dStartDate) > 5 Then
            ' The ratio is read one record before the pattern end and must be below
            ' ParameterValue(0): at the default of 2.5, a ratio of 2.4 passes and 2.5 fails.
            If afAskBidRatio(lIndex - 1) < Me.ParameterValue(0) And afAccdDvg(lIndex) = 0 Then
                ' The signal is placed on the pattern's end record, and a direction that is
                ' neither long nor short adds nothing.
                If aoSupportResistance(i).nDirection = EldeLin.CPatternBase.enuSignalSign.enuLong Then
                    Call oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lIndex, 0, EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                ElseIf aoSupportResistance(i).nDirection = EldeLin.CPatternBase.enuSignalSign.enuShort Then
                    Call oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lIndex, 0, EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                End If
            End If
        End If
    Next i
End Sub
'##############################################################################################################################################################
Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
'**************************************************************************************************************************************************************
'Purpose: This function creates trading signals for systems that are based on realtime and on price alone.
'Inputs:  None
'Outputs: None
'**************************************************************************************************************************************************************
    If oPlot Is Nothing Then Exit Sub

    ' Signals are always built over the whole data set, from record 0 to NumRec - 1; oPlot is only
    ' checked for Nothing.
    Call CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)

End Sub
'##############################################################################################################################################################
Public Sub New()
'**************************************************************************************************************************************************************
'Purpose: Initializes the system's name, description, parameters, and optimization values
'Inputs:  None
'Outputs: None
'**************************************************************************************************************************************************************
    MyBase.New()
    ' Each array has one element because the system exposes exactly one parameter, read in
    ' CreateSignals as ParameterValue(0).
    Dim abShadeDirection(0) As Boolean
    Dim sParmNames(0) As String, aenParmTypes(0) As EldeLin.enuParamType
    Dim afMinRange(0) As Single, afMaxRange(0) As Single, afIncrement(0) As Single, afDefaultValue(0) As Single
    Dim afMinDisplay(0) As Single, afMaxDisplay(0) As Single

    sParmNames(0) = "Range Size"
    aenParmTypes(0) = EldeLin.enuParamType.enuParamTypeFloat
    ' Optimization steps from 1 to 3 by 0.25, giving nine trial values; the default of 2.5 lies on
    ' that grid.
    afMinRange(0) = 1
    afMaxRange(0) = 3
    afIncrement(0) = 0.25
    abShadeDirection(0) = False
    afMinDisplay(0) = 1
    afMaxDisplay(0) = 3
    afDefaultValue(0) = 2.5

    Call InitializeSystem(EldeLin.enuSystemClass.enuSystemClassPattern)
    Call InitializeDescription("RT Breakaway", "RTB", "RT Breakaway")

    ' The count comes from the names array, so adding a parameter means growing every array here
    ' in step.
    Call InitializeParameters(sParmNames.Length, sParmNames, aenParmTypes, afDefaultValue)
    Call InitializeParameterDisplaySettings(afMinDisplay, afMaxDisplay)
    Call InitializeOptimization(afMinRange, afMaxRange, afIncrement, abShadeDirection)
End Sub
'##############################################################################################################################################################
End Class
