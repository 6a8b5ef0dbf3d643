''' <summary>
''' Takes long and short signals from a fixed-setting CSystemRSIC run and passes on only those that
''' clear two real-time filters. CreatePlot calls CreateSignals over every record. CreateSignals
''' collects the RSIC signals in a private buffer and fetches per-record ask/bid ratio and afAccdDvg
''' arrays through GetRTFilters. It copies a signal into oSignals only when the ratio on the record
''' before it exceeds the "Range Size" parameter and afAccdDvg there is zero. The constructor
''' registers that parameter with its display range and optimization grid.
''' </summary>
Public Class CSystemRTSnapback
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
    Dim oRSIC As New WelmeLor.CSystemRSIC, oSignalsEx As EldeLin.CSignalsExBase = New OSUtility.CSignals(), afAccdDvg() As Single, afAskBidRatio() As Single, i As Integer, lIndex As Integer

    ' These are fixed settings for CSystemRSIC and are independent of this system's own parameter.
    oRSIC.ParameterValue(0) = 9
    oRSIC.ParameterValue(1) = 30
    oRSIC.ParameterValue(2) = 70

    ' Results go into the separate oSignalsEx buffer, so unfiltered signals never reach the
    ' caller's oSignals.
    Call oRSIC.CreateSignals(lStartRec, lEndRec, oDP, oSignalsEx, oIndicators)

    ' With no candidate signals the routine ends before GetRTFilters is called.
    If oSignalsEx.NumberOfSignals <= 0 Then Exit Sub

    If Not GetRTFilters(lEndRec, oDP, oIndicators, afAccdDvg, afAskBidRatio) Then Exit Sub

    For i = 0 To oSignalsEx.NumberOfSignals - 1
        ' Each buffered signal carries its record number, which indexes both filter arrays
        ' directly.
        lIndex = oSignalsEx.ArrRecordNumbers(i)

        If lIndex >= 0 Then
            ' This test is the reverse of RT Breakaway's: the ratio one record earlier must exceed
            ' ParameterValue(0). At the default of 6, a ratio of 6.5 passes and 6 fails.
            If afAskBidRatio(lIndex - 1) > Me.ParameterValue(0) And afAccdDvg(lIndex) = 0 Then

                ' The signal keeps its original record and direction, and any other signal kind in
                ' the buffer is dropped.
                If oSignalsEx.ArrSignals(i) = EldeLin.enuSignals.enuSignalsLong Then
                    Call oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lIndex, 0, EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                ElseIf oSignalsEx.ArrSignals(i) = EldeLin.enuSignals.enuSignalsShort Then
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

    ' Signals are built for every record, from 0 to NumRec - 1; oPlot is only checked for Nothing.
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
    ' Each array has one element because the system exposes one parameter, read as
    ' ParameterValue(0).
    Dim abShadeDirection(0) As Boolean
    Dim sParmNames(0) As String, aenParmTypes(0) As EldeLin.enuParamType
    Dim afMinRange(0) As Single, afMaxRange(0) As Single, afIncrement(0) As Single, afDefaultValue(0) As Single
    Dim afMinDisplay(0) As Single, afMaxDisplay(0) As Single

    sParmNames(0) = "Range Size"
    aenParmTypes(0) = EldeLin.enuParamType.enuParamTypeFloat
    ' Optimization steps from 3 to 7 by 0.5, giving nine trial values that include the default of
    ' 6.
    afMinRange(0) = 3
    afMaxRange(0) = 7
    afIncrement(0) = 0.5
    abShadeDirection(0) = False
    afMinDisplay(0) = 3
    afMaxDisplay(0) = 7
    afDefaultValue(0) = 6

    ' The system is registered as oscillator class, unlike the pattern class used by RT Breakaway.
    Call InitializeSystem(EldeLin.enuSystemClass.enuSystemClassOscillator)
    Call InitializeDescription("RT Snapback", "RTS", "RT Snapback")

    ' The count comes from the names array, so every array above must grow together if a parameter
    ' is added.
    Call InitializeParameters(sParmNames.Length, sParmNames, aenParmTypes, afDefaultValue)
    Call InitializeParameterDisplaySettings(afMinDisplay, afMaxDisplay)
    Call InitializeOptimization(afMinRange, afMaxRange, afIncrement, abShadeDirection)
End Sub
'##############################################################################################################################################################
End Class
