''' <summary>
''' Provides an exit stop with no user parameters that closes a trade when the close crosses back
''' over a fixed 5-bar simple moving average. CalculateExit fetches the closes and, through
''' GetMovingAvg, the average from the same data provider. It then scans from the entry bar up to
''' the exit bar already held in tExitInfo and pulls that exit earlier to the first crossing. Plot
''' draws nothing.
''' </summary>
Public Class CStopT3S1
  Inherits EldeLin.CStopBase

  Public Sub New()
    Dim sDescript As String
    Dim asParamNames(-1), asSubNames(-1) As String
    Dim aeParamTypes(-1) As EldeLin.enuParamType
    Dim afMinValue(-1), afMaxValue(-1) As Single
    Dim afStepValue(-1), afDefaultValue(-1) As Single
    Dim afParamValue(-1), afOptMaxValue(-1) As Single
    Dim abLogScale(-1), abAbout(-1) As Boolean
    Dim afObjectValue(-1) As System.Drawing.Color
    Dim aeObjectStyle(-1) As EldeLin.enuLineStyle
    Dim abObjectShow(-1) As Short

    sDescript = "Signals an exit for the S1 strategy"

    Call InitializeStop(False, True, _
                     EldeLin.enuPriceUnit.enuPriceUnitPercent, False, _
                     False, False, _
                     EldeLin.INSStops.enuEntryCalcOptions.enuEntry, _
                     False)

    Call InitializeDescription("T3 S1-Stop", "T3 S1-Stop", sDescript, _
       "T3S1")

    ' Every array passed here and below is declared with upper bound -1, so each has Length 0 and
    ' the stop registers no sub-plots, parameters or optimization ranges.
    Call InitializeDisplaySettings(asSubNames.Length, asSubNames, afObjectValue, _
       aeObjectStyle, abObjectShow)

    Call InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamValue)

    Call InitializeParameterDisplaySettings(afDefaultValue, afMaxValue, abAbout)

    Call InitializeOptimization(afMinValue, afOptMaxValue, afStepValue, abLogScale)

  End Sub
  Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, _
       ByVal oIndicators As EldeLin.CIndicatorLibBase, _
       ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, _
       ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, _
       ByVal anShortAdvisor() As Short, _
       ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

    Dim lMovAvgLen As Integer = 5
    Dim afClose() As Single
    Dim afMovAvgLen() As Single
    Dim lIndex, lNumRec, lLastRec As Integer

    lNumRec = oDP.NumRec
    ' With 5 or fewer records the sub returns before tExitInfo is touched, so bActive and the exit
    ' bar keep the caller's values.
    If lNumRec <= lMovAvgLen Then Exit Sub

    If lEntryRec <= 0 Then Exit Sub '~~> signals that no entry was on

    'get data and moving average
    afClose = oDP.ArrClose
    GetMovingAvg(oDP, lMovAvgLen, afMovAvgLen)

    ' Moves the scan start up to bar 5; for example, an entry on bar 2 is first tested on bar 5.
    If lEntryRec < lMovAvgLen Then lEntryRec = lMovAvgLen

    ' Set before the scan, so the stop is marked active even when no crossing is found and
    ' nExitBar keeps its incoming value.
    tExitInfo.bActive = True

    If bLong Then
      ' The incoming nExitBar is the last bar tested. Example: entry 10, nExitBar 40, and bar 17
      ' closes at 101 over an average of 100; the long exit moves to bar 17 and the scan ends.
      lLastRec = tExitInfo.nExitBar
      For lIndex = lEntryRec To lLastRec
        If afClose(lIndex) > afMovAvgLen(lIndex) Then
          tExitInfo.nExitBar = lIndex
          tExitInfo.nSigExit = EldeLin.enuStops.enuStopMovAvgXOver
          Exit Sub
        End If
      Next
    Else
      lLastRec = tExitInfo.nExitBar
      For lIndex = lEntryRec To lLastRec
        If afClose(lIndex) < afMovAvgLen(lIndex) Then
          tExitInfo.nExitBar = lIndex
          tExitInfo.nSigExit = EldeLin.enuStops.enuStopMovAvgXOver
          Exit Sub
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Asks the data provider for a simple moving average of length nParam and returns the result's
  ''' first single-precision array through afMovAvg. The CType cast throws InvalidCastException if
  ''' oDP is not a COTDPBase.
  ''' </summary>
  Private Shared Sub GetMovingAvg(ByVal oDP As EldeLin.CNSDPBase, ByVal nParam As Integer, _
                                  ByRef afMovAvg() As Single)

    Dim oCalc As EldeLin.CCalculationsBase
    Dim afCalcParams As Single() = {nParam _
                           , 4}
    oCalc = CType(oDP, EldeLin.COTDPBase).GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, EldeLin.enuTerm.enuTermShort, _
                                                          afCalcParams)
    afMovAvg = oCalc.ArraySingleData(0)

  End Sub
  Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
    ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, _
    ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

  End Sub

  Public Overrides ReadOnly Property Summary() As String
    Get
      Return "T3S1 Stop"
    End Get
  End Property

End Class
