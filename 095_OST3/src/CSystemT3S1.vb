' Generates long-only entry signals when a 5-period relative strength index of the closes drops
' below 10. CreateSignals and CreatePlot both delegate to RunSignals. CreateSignals uses the range
' the caller gives, while CreatePlot uses every record from 0 to NumRec minus 1; only CreatePlot
' passes a plot object and sets bPlot. WarmupPeriod reports the same 5 bars held in mnPeriods, so
' the caller and the indicator use one length. The system registers no parameters.
Imports EldeLin

Public Class CSystemT3S1
  Inherits EldeLin.CSystemBase
  ''' <summary>
  ''' Serves as both the index length and the warmup length; it is not exposed as a parameter, so it
  ''' stays 5.
  ''' </summary>
  Private mnPeriods As Integer = 5

  Public Sub New()
    Dim sDescript As String
    Dim asParamNames(-1), asSubNames(-1) As String
    Dim aeParamTypes(-1) As EldeLin.enuParamType
    Dim afMinValue(-1), afMaxValue(-1) As Single
    Dim afStepValue(-1), afDefaultValue(-1) As Single
    Dim afParamValue(-1), afOptMaxValue(-1) As Single
    Dim abLogScale(-1) As Boolean
    Dim afObjectValue(-1) As System.Drawing.Color
    Dim aeObjectStyle(-1) As EldeLin.enuLineStyle
    Dim abObjectShow(-1) As Short

    sDescript = "System generates T3S1 signals"

    Call InitializeSystem(EldeLin.enuSystemClass.enuSystemClassOscillator)

    Call InitializeDescription("T3 S1", "T3S1", sDescript)

    Call InitializeDisplaySettings(asSubNames.Length, asSubNames, afObjectValue, aeObjectStyle, abObjectShow)

    Call InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamValue)

    Call InitializeParameterDisplaySettings(afDefaultValue, afMaxValue, Nothing, Nothing, Nothing, Nothing)

    Call InitializeOptimization(afMinValue, afOptMaxValue, afStepValue, abLogScale)

  End Sub
  ''' <summary>
  ''' Ignores afMaxParm and always returns mnPeriods.
  ''' </summary>
  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    Return mnPeriods
  End Function
  Public Overloads Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
          ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
          ByVal oIndicators As EldeLin.CIndicatorLibBase)

    Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

  End Sub
  Public Overloads Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
          ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

    Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

  End Sub
  Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
    ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
    '******************************************************************************
    ' Run the signal generator logic

    Dim lIndex, lNumRec, lLastRec As Integer
    Dim afRSI() As Single
    Dim afClose() As Single

    lNumRec = lEndRec - lStartRec + 1
    If lNumRec <= 0 Or mnPeriods < 1 Then Exit Sub
    If lEndRec < 0 Then Exit Sub
    If lStartRec < 0 Then Exit Sub
    If lStartRec > lEndRec Then Exit Sub

    'get RSI
    afClose = oDP.ArrClose

    ' The record count lStartRec + lNumRec equals lEndRec + 1, so the index covers bars 0 to
    ' lEndRec; a false return ends the run with no signals.
    If Not oIndicators.indRelStrengthIndex(0, lStartRec + lNumRec, afClose, mnPeriods, afRSI) Then Exit Sub

    ' The first bar tested is lStartRec + 5, the first bar the index has a value on (it is 0
    ' before).
    lLastRec = lStartRec + mnPeriods
    ' Example: a start of 100 and an end of 200 tests bars 105 to 200, adding a long signal at
    ' that bar's close in the price zone each time the index is under 10.
    For lIndex = lLastRec To lEndRec
      If afRSI(lIndex) < 10 Then
        'go long at market
        Call oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lIndex, afClose(lIndex), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
      End If
    Next

    If bPlot Then
    End If
  End Sub
End Class
