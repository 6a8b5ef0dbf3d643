''' <summary>
''' Provides an exit stop driven by a relative strength index whose length and threshold are user
''' parameters. The constructor registers two parameters, Periods and Offset, with their ranges and
''' optimization steps. CalculateExit reads them back from the inherited mafParamValue array and
''' computes the index over the closes up to the current exit bar. It then moves that exit to the
''' first bar where the index passes its threshold. Plot draws nothing.
''' </summary>
Public Class CStopT3S2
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

    sDescript = "Signals an exit for the S2 strategy"

    Call InitializeStop(False, True, _
                     EldeLin.enuPriceUnit.enuPriceUnitPercent, False, _
                     False, False, _
                     EldeLin.INSStops.enuEntryCalcOptions.enuEntry, _
                     False)

    Call InitializeDescription("T3 S2-Stop", "T3 S2-Stop", sDescript, _
       "T3S2")

    Call InitializeDisplaySettings(asSubNames.Length, asSubNames, afObjectValue, _
       aeObjectStyle, abObjectShow)

    asParamNames = New String() {"Periods", "Offset"}
    aeParamTypes = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat}
    ' The starting values are 2 bars and an offset of 30, while the display defaults passed below
    ' are 1 and 0.
    afParamValue = New Single() {2, 30}

    afDefaultValue = New Single() {1, 0}
    afMaxValue = New Single() {100, 100}
    ' Each range runs in steps of 1 up to 100; Periods cannot go below 1, and Offset can go down
    ' to 0.
    afMinValue = New Single() {1, 0}
    afOptMaxValue = New Single() {100, 100}
    afStepValue = New Single() {1, 1}
    abLogScale = New Boolean() {False, False}
    abAbout = New Boolean() {False, False}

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

    ' Index 0 is used as the index length and index 1 as the threshold offset; the Single is
    ' converted to Integer on assignment.
    Dim lRSILen As Integer = mafParamValue(0)
    Dim fOffset As Single = mafParamValue(1)

    Dim afClose(), afRSI() As Single
    Dim lIndex, lNumRec, lLastBar As Integer

    lNumRec = oDP.NumRec
    If lNumRec <= lRSILen Then Exit Sub

    If lEntryRec <= 0 Then Exit Sub

    If lRSILen < 1 Then Exit Sub

    afClose = oDP.ArrClose

    lNumRec = oDP.NumRec
    ' Caps the record count given to the indicator at one past the current exit bar. Example: 500
    ' records and nExitBar 120 give 121.
    If tExitInfo.nExitBar + 1 < lNumRec Then lNumRec = tExitInfo.nExitBar + 1 '+1 to get live bar

    ' If the indicator reports failure, the sub returns before bActive is set and leaves tExitInfo
    ' unchanged.
    If Not oIndicators.indRelStrengthIndex(0, lNumRec, afClose, mafParamValue(0), afRSI) Then Exit Sub

    If lEntryRec < lRSILen Then lEntryRec = lRSILen

    tExitInfo.bActive = True
    If bLong Then
      lLastBar = tExitInfo.nExitBar
      For lIndex = lEntryRec To lLastBar
        ' A long exits when the index rises above 100 minus the offset, which is 70 with the
        ' starting offset of 30; a short exits below the offset itself, which is 30.
        If afRSI(lIndex) > (100 - fOffset) Then
          tExitInfo.nExitBar = lIndex
          tExitInfo.nSigExit = EldeLin.enuStops.enuStopUserDefined
          Exit Sub
        End If
      Next lIndex
    Else
      lLastBar = tExitInfo.nExitBar
      For lIndex = lEntryRec To lLastBar
        If afRSI(lIndex) < fOffset Then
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
      Return "T3S2 Stop"
    End Get
  End Property

End Class
