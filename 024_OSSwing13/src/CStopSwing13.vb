' Ends a trade at the first bar after entry where the close crosses a five-bar simple moving
' average. The constructor registers the stop with no display lines and no inputs, so the period
' is fixed in code. CalculateExit reads the close series, gets the average through GetMovingAvg,
' and moves the exit bar it was given back to the first bar that qualifies.
Option Explicit On
Option Strict On

Imports EldeLin

Public Class CStopSwing13
  Inherits CStopBase

  Public Sub New()
    Dim sDesc As String = "Signals an exit for the Swing-13 strategy"

    Dim sDispStrings() As String = {}
    Dim pcolColor() As Color = {}
    Dim peStyle() As enuLineStyle = {}
    Dim pnWidth() As Short = {}
    Dim sInputNames() As String = {}
    Dim pInputTypes() As enuParamType = {}
    Dim pfltInputs() As Single = {}
    Dim pfltDefaults() As Single = {}
    Dim pfltIncrements() As Single = {}
    Dim pfltMins() As Single = {}
    Dim pfltMaxs() As Single = {}
    Dim pfltDecimals() As Single = {}
    Dim pbShowFlashing() As Boolean = {}
    Dim pbVisible() As Boolean = {}

    InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, False, False, INSStops.enuEntryCalcOptions.enuClose, False)
    InitializeDescription("Swing-13 Stop", "Swing-13 Stop", sDesc, "Swing-13")
    InitializeDisplaySettings(sDispStrings.Length, sDispStrings, pcolColor, peStyle, pnWidth)
    InitializeParameters(sInputNames.Length, sInputNames, pInputTypes, pfltInputs)
    InitializeParameterDisplaySettings(pfltDefaults, pfltIncrements, pbVisible)
    InitializeOptimization(pfltMins, pfltMaxs, pfltDecimals, pbShowFlashing)
  End Sub


  Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal lEntryRec As Integer, _
      ByVal fEntryPrice As Single, _
      ByVal bCloseThruStop As Boolean, _
      ByVal anLongAdvisor() As Short, _
      ByVal anShortAdvisor() As Short, _
      ByRef tExitInfo As INSStops.TypeExitInfo)

    Const lPERIOD As Integer = 5
    Dim i As Integer
    Dim afClose() As Single = Nothing
    Dim afMovAvg() As Single = Nothing

    ' If there are too few records for a five-bar average, or no valid entry bar, tExitInfo is
    ' left untouched.
    If oDP.NumRec <= lPERIOD Then Exit Sub
    If lEntryRec <= 0 Then Exit Sub
    afClose = oDP.ArrClose
    GetMovingAvg(oDP, lPERIOD, afMovAvg)
    ' Earlier bars have no full average window, so the scan never starts before bar 5. For
    ' example, an entry at bar 2 is first checked at bar 5.
    If lEntryRec < lPERIOD Then lEntryRec = lPERIOD
    ' The stop is marked active even when no bar qualifies. In that case nExitBar keeps the value
    ' the caller passed in.
    tExitInfo.bActive = True

    ' A long position exits on the first close above the average and a short on the first close
    ' below it. The scan stops at the exit bar the caller already chose.
    If bLong Then
      For i = lEntryRec To tExitInfo.nExitBar
        If afClose(i) > afMovAvg(i) Then
          tExitInfo.nExitBar = i
          tExitInfo.nSigExit = enuStops.enuStopMovAvgXOver
          Exit Sub
        End If
      Next

    Else
      For i = lEntryRec To tExitInfo.nExitBar
        If afClose(i) < afMovAvg(i) Then
          tExitInfo.nExitBar = i
          tExitInfo.nSigExit = enuStops.enuStopMovAvgXOver
          Exit Sub
        End If
      Next
    End If
  End Sub


  Private Shared Sub GetMovingAvg(ByVal oDP As CNSDPBase, ByVal nParam As Integer, ByRef afMovAvg() As Single)
    Dim oMA As CCalculationsBase = Nothing

    ' The average comes from the data provider's calculations rather than being computed here. oDP
    ' must be a COTDPBase, or the cast throws.
    oMA = DirectCast(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.enuTermMedium, New Single() {nParam, 4})
    afMovAvg = oMA.ArraySingleData(0)
  End Sub


  Public Overrides Sub Plot( _
      ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase, _
      ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)


  End Sub


  Public Overrides ReadOnly Property Summary() As String
    Get
      Return "Swing-13 Stop"
    End Get
  End Property

End Class
