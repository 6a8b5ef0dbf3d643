' Produces long and short signals from a six-bar price rate of change of closes, using -9 and 9 as
' trigger levels, and can also plot the oscillator. CreateSignals and CreatePlot both call
' RunSignals, which computes the rate of change and passes it to GenerateSignalsROCC. Only when
' plotting does it go on to scale and draw the oscillator. GenerateSignalsROCC marks the warm-up
' bars with Single.MinValue, and GetStartIndex skips those marks so the plot starts at real data.
Option Explicit On
Option Strict On

Imports EldeLin

Public Class CSystemSwing13
  Inherits CSystemBase

#Region " Constructor "

  Public Sub New()
    Dim sDescription As String = "Swing-13 system."
    Dim pcolColor() As Color = {Color.DarkGray}
    Dim peStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}

    InitializeSystem(enuSystemClass.enuSystemClassOscillator)
    InitializeDescription("Swing-13", "SWING-13", sDescription)
    InitializeDisplaySettings(1, Nothing, pcolColor, peStyle, Nothing)
  End Sub

#End Region

#Region " Parameters "

  ''' <summary>
  ''' Six bars matches the rate-of-change period used in RunSignals.
  ''' </summary>
  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    Const lMOMENTUM_PERIOD As Integer = 6

    Return lMOMENTUM_PERIOD
  End Function

#End Region


#Region " Calculations "

  Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
      ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

     RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
  End Sub


  Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
  End Sub


  Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
      ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

    Const lROCC_PERIOD As Integer = 6

    Dim fli1 As Single = -9.0!
    Dim fli2 As Single = 9.0!
    Dim fLevels(4) As Single
    Dim sNames(4) As String
    Dim afROCC() As Single = Nothing
    Dim lSize As Integer
    Dim lStart As Integer
    Dim fMin As Single
    Dim fMax As Single

    lSize = lEndRec - lStartRec + 1
    ' A range no longer than the period leaves no rate of change to test.
    If lSize <= 0 Or lROCC_PERIOD < 1 Or lSize <= lROCC_PERIOD Then Exit Sub
    If Not oIndicators.indPriceRateOfChange(lStartRec, lSize, oDP.ArrClose, lROCC_PERIOD, afROCC) Then Exit Sub
    GenerateSignalsROCC(lROCC_PERIOD, lStartRec, lEndRec, fli1, fli2, afROCC, oSignals)

    If bPlot = False Then Exit Sub

    lStart = GetStartIndex(afROCC)
    fMin = oIndicators.indMin(lStartRec + lStart, lSize - lStart, afROCC)
    fMax = oIndicators.indMax(lStartRec, lSize, afROCC)
    ' A flat series would give a zero-height scale. Widening it by one on each side keeps it
    ' drawable, so 4 and 4 become 3 and 5.
    If fMin = fMax Then
      fMin -= 1.0!
      fMax += 1.0!
    End If

    ' Only zero and the two trigger levels get labels. The min and max entries just bound the
    ' scale.
    fLevels(0) = fli1 : sNames(0) = fli1.ToString
    fLevels(1) = 0.0! : sNames(1) = "0"
    fLevels(2) = fli2 : sNames(2) = fli2.ToString
    fLevels(3) = fMin
    fLevels(4) = fMax

    oPlot.PlotFullScaleCustom(5, fLevels, sNames, Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.enuPalScale))
    oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, afROCC, manLineColor(0), manLineStyle(0), manLineWidth(0), Nothing, Nothing)
    oPlot.PlotFullSignals(DirectCast(oSignals, CSignalsExBase), Nothing, Nothing)
  End Sub


  Private Shared Sub GenerateSignalsROCC(ByVal lPeriods As Integer, _
    ByVal lStartRec As Integer, _
    ByVal lEndRec As Integer, _
    ByVal fLevel1 As Single, _
    ByRef fLevel2 As Single, _
    ByRef afDest() As Single, _
    ByVal oSignals As CSignalsBase)

    Dim slastPos As Boolean = True
    Dim sCrossedUp As Boolean
    Dim sCrossedDown As Boolean
    Dim lFor As Integer
    Dim fPrevious As Single
    Dim lPos As Integer

    sCrossedDown = False
    sCrossedUp = False
    ' The first lPeriods values are overwritten with a no-data marker. This changes the caller's
    ' array, which is later plotted.
    For lFor = lStartRec To lStartRec + lPeriods - 1
      afDest(lFor) = Single.MinValue
    Next
    For lFor = lStartRec + lPeriods - 1 To lEndRec
      If afDest(lFor) <> Single.MinValue Then Exit For
    Next

    ' fPrevious starts from the first real value, and the scan begins one bar later, because each
    ' test compares a bar with the one before it.
    If lFor <= lEndRec Then
      fPrevious = afDest(lFor)
      lFor += 1
    End If

    For lFor = lFor To lEndRec

      ' A fall below fLevel1 arms a long, and the long fires when the value turns up while the
      ' prior bar is still below the level. For example, with values -8, -10, -11, -10.5: the drop
      ' to -10 arms, and the rise from -11 to -10.5 gives a long at that bar.
      If sCrossedDown = True AndAlso fPrevious < fLevel1 AndAlso _
          afDest(lFor) > fPrevious Then
        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lFor, afDest(lFor), enuPCDChartZone.enuChartZonePlot1)
        lPos = 1
        sCrossedDown = False
        sCrossedUp = True
        GoTo CheckFor0

      End If

      If sCrossedUp = True AndAlso fPrevious > fLevel2 AndAlso _
          afDest(lFor) < fPrevious Then
        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lFor, afDest(lFor), enuPCDChartZone.enuChartZonePlot1)
        lPos = 2
        sCrossedDown = True
        sCrossedUp = False
        GoTo CheckFor0
      End If

      ' A downward cross arms only when the last signal was long or no cross has been seen yet.
      ' The first qualifying cross clears slastPos.
      If fPrevious > fLevel1 AndAlso afDest(lFor) < fLevel1 Then
        If lPos = 1 OrElse slastPos Then
          lPos = 0
          sCrossedDown = True
          slastPos = False
        End If
        GoTo CheckFor0
      End If

      If fPrevious < fLevel2 AndAlso afDest(lFor) > fLevel2 Then
        If lPos = 2 OrElse slastPos Then
          lPos = 0
          sCrossedUp = True
          slastPos = False
          GoTo CheckFor0
        End If
        GoTo CheckFor0
      End If

CheckFor0:
      fPrevious = afDest(lFor)
    Next lFor
  End Sub


  Private Function GetStartIndex(ByVal afData() As Single) As Integer
    Dim i As Integer

    For i = 0 To afData.Length - 1
      ' Values within plus or minus 1E+20 count as real data, which excludes the Single.MinValue
      ' marks. If none qualify, the last index is returned.
      If afData(i) > -1.0E+20 And afData(i) < 1.0E+20 Then Exit For
    Next i

    If i > afData.Length - 1 Then i = afData.Length - 1
    Return i
  End Function

#End Region

End Class
