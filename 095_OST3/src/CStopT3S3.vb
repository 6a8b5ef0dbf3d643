''' <summary>
''' Exit stop with no parameters, using a 2-bar relative strength index: a long exits above 65, a
''' short below 35.
''' </summary>
Public Class CStopT3S3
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

    sDescript = "Signals an exit for the S3 strategy"

    Call InitializeStop(False, True, _
                     EldeLin.enuPriceUnit.enuPriceUnitPercent, False, _
                     False, False, _
                     EldeLin.INSStops.enuEntryCalcOptions.enuEntry, _
                     False)

    Call InitializeDescription("T3 S3-Stop", "T3 S3-Stop", sDescript, _
       "T3S3")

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

    ' The length is fixed at 2, so the sub needs at least 3 records and the scan never starts
    ' before bar 2.
    Dim lRSILen As Integer = 2

    Dim afClose(), afRSI() As Single
    Dim lIndex, lNumRec, lLastBar As Integer

    lNumRec = oDP.NumRec
    If lNumRec <= lRSILen Then Exit Sub

    ' An entry record of 0 or less means no trade is open, and tExitInfo is left untouched.
    If lEntryRec <= 0 Then Exit Sub

    If lRSILen < 1 Then Exit Sub

    afClose = oDP.ArrClose

    lNumRec = oDP.NumRec
    ' Limits the indicator to one record past the current exit bar; with 300 records and nExitBar
    ' 49, only 50 records are computed.
    If tExitInfo.nExitBar + 1 < lNumRec Then lNumRec = tExitInfo.nExitBar + 1 '+1 to get live bar

    ' On failure the sub returns before bActive is set.
    If Not oIndicators.indRelStrengthIndex(0, lNumRec, afClose, lRSILen, afRSI) Then Exit Sub

    If lEntryRec < lRSILen Then lEntryRec = lRSILen

    ' Marked active before scanning, so the stop stays active with the incoming exit bar when no
    ' bar crosses the threshold.
    tExitInfo.bActive = True
    If bLong Then
      lLastBar = tExitInfo.nExitBar
      ' Walks from the entry bar to the incoming exit bar and stops at the first long exit; for
      ' example, index values 50, 60 and 70 on bars 5 to 7 give an exit on bar 7.
      For lIndex = lEntryRec To lLastBar
        If afRSI(lIndex) > 65 Then
          tExitInfo.nExitBar = lIndex
          tExitInfo.nSigExit = EldeLin.enuStops.enuStopUserDefined
          Exit Sub
        End If
      Next lIndex
    Else
      lLastBar = tExitInfo.nExitBar
      For lIndex = lEntryRec To lLastBar
        ' The short threshold is written as 100 minus 65, which is 35, keeping it symmetric with
        ' the long one.
        If afRSI(lIndex) < 100 - 65 Then
          tExitInfo.nExitBar = lIndex
          tExitInfo.nSigExit = EldeLin.enuStops.enuStopUserDefined
          Exit Sub
        End If
      Next lIndex
    End If
  End Sub
  Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
    ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, _
    ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

  End Sub

  Public Overrides ReadOnly Property Summary() As String
    Get
      Return "T3S3 Stop"
    End Get
  End Property

End Class
