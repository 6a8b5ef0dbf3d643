' Builds a volume accumulation oscillator system from the open, high, low, close and volume
' arrays, signalling long when the value rises above 50 and short when it falls below -50.
' RunSignals computes the indicator over the requested range and hands it to GenerateSignalsVAPB.
' Its per-side bar counters keep a signal from repeating until more than Days bars have passed
' since the last extreme on that side. Only the plotting path builds the ±50 limit arrays, the
' scale and the line, and the Periods parameter both feeds the indicator and sets the first bar
' tested or drawn.
Imports EldeLin

Public Class CSystemVAPB
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Volume Accumulation Breakout", "VAPB", "Volume accumulation above 50 or below -50")
        InitializeDisplaySettings(1, New String() {"Volume Accumulation"})
        InitializeParameters(2, New String() {"Periods", "Days"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 5})
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim exceptionText As String = String.Empty
        Try
            ' The larger of Periods and Days, e.g. the defaults 14 and 5 give 14.
            Return Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(1)))
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim exceptionText As String = String.Empty
        Try
            ' Signals only, over the caller's range; Nothing and False skip all plotting.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim exceptionText As String = String.Empty
        Try
            ' Plotting covers every record and regenerates the signals on that full range.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
        End Try
    End Sub

    ''' <summary>
    ''' Band level for the plot scale, its labels and the seeded per-record limits.
    ''' </summary>
    Private Const BONANZA_VAL As Integer = 50
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim lPeriods As Integer, lDays As Integer, lVolAvgType As Integer
        Dim lNumRecs As Integer, i As Integer
        Dim afVAPB() As Single = Nothing
        Dim aiPlotOffset(4) As Single, atxLabels(4) As String
        Dim dMinimum As Single, dMaximum As Single, fVAPBMin As Single(), fVAPBMax As Single()

        lPeriods = CInt(mafParamValue(0))
        lDays = CInt(mafParamValue(1))

        'constant for simple moving average
        lVolAvgType = 1

        lNumRecs = lEndRec - lStartRec + 1

        'abort if not enough bars
        If lNumRecs <= 0 Or lPeriods < 1 Or lNumRecs <= lPeriods Then Exit Sub

        ' The indicator covers only lStartRec..lEndRec; when it reports failure, no signals are
        ' generated and nothing is plotted.
        If oIndicators.indVolAccumulation(lStartRec, lNumRecs, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), lPeriods, lVolAvgType _
              , afVAPB) Then

            'generate signals
            GenerateSignalsVAPB(lPeriods, lStartRec, lEndRec, lDays, afVAPB, oSignals)

            If bPlot Then

                'load real minimum and maximums
                ReDim fVAPBMin(lEndRec), fVAPBMax(lEndRec)
                ' Seeds each record's plot limits at -50 and 50 so the band always includes both
                ' thresholds.
                For i = lStartRec To lEndRec
                    fVAPBMin(i) = -BONANZA_VAL
                    fVAPBMax(i) = BONANZA_VAL
                Next i
                ' The seeded arrays and afVAPB are passed from the first bar after Periods, and
                ' the returned arrays replace them as the lower and upper limits for the line and
                ' signals.
                fVAPBMin = oIndicators.indMinArray(lStartRec + lPeriods, lNumRecs - lPeriods, fVAPBMin, afVAPB)
                fVAPBMax = oIndicators.indMaxArray(lStartRec + lPeriods, lNumRecs - lPeriods, fVAPBMax, afVAPB)

                'plot indicator
                'compute scale minimum
                dMinimum = oIndicators.indMin(lStartRec + lPeriods, lNumRecs - lPeriods, afVAPB)
                dMaximum = oIndicators.indMax(lStartRec + lPeriods, lNumRecs - lPeriods, afVAPB)
                ' A flat series would give a zero-height range, so it is widened by 1 on each
                ' side.
                If dMinimum = dMaximum Then
                    dMinimum -= 1
                    dMaximum += 1
                End If
                ' Three labelled lines at -50, 0 and 50; offsets 3 and 4 stay at ±50 unless the
                ' data goes beyond. Example: minimum -72 and maximum 40 give -72 and 50.
                aiPlotOffset(0) = -BONANZA_VAL : atxLabels(0) = CStr(-BONANZA_VAL)
                aiPlotOffset(1) = 0 : atxLabels(1) = CStr(0)
                aiPlotOffset(2) = BONANZA_VAL : atxLabels(2) = CStr(BONANZA_VAL)
                If dMinimum > -BONANZA_VAL Then aiPlotOffset(3) = -BONANZA_VAL Else aiPlotOffset(3) = dMinimum
                If dMaximum < BONANZA_VAL Then aiPlotOffset(4) = BONANZA_VAL Else aiPlotOffset(4) = dMaximum
                oPlot.PlotFullScaleCustom(5, aiPlotOffset, atxLabels, fVAPBMin, fVAPBMax, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                oPlot.PlotFullIndicator(lStartRec + lPeriods, lEndRec, afVAPB, manLineColor(0), manLineStyle(0) _
                  , manLineWidth(0), fVAPBMin, fVAPBMax)

                'Now PLOT the entry/exit signals drawing the "buy" and "sell" arrows
                'and as VERTICAL lines the entry/stoploss/recovery value on the main chart
                oPlot.PlotFullSignals(oSignals, fVAPBMin, fVAPBMax)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tests each bar from lStartRec + lPeriods. lLastBuy and lLastSell count bars since the value
    ''' was last above 50 or below -50 and are reset on every such bar, whether or not a signal is
    ''' added. Both start at lStartRec + lPeriods, so with the defaults (14 &gt; 5) the first
    ''' crossing on each side signals.
    ''' </summary>
    Private Shared Sub GenerateSignalsVAPB(ByVal lPeriods As Integer, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lDays As Integer, ByRef afVAPB() As Single _
      , ByVal oSignals As CSignalsBase)
        Dim i As Integer, lLastBuy As Integer, lLastSell As Integer

        lLastBuy = lStartRec + lPeriods
        lLastSell = lStartRec + lPeriods

        For i = lStartRec + lPeriods To lEndRec

            'Then Bankers Dream Cross Sig if "Vol Accum Period Bias" > 50
            If afVAPB(i) > 50 Then
                ' Needs more than lDays bars since the last bar above 50. Example with lDays 5: a
                ' bar above 50 at 20 leaves lLastBuy at 1 after that bar; if bars 21 to 25 stay at
                ' or below 50, the counter is 6 at bar 26 and a long is added, while a return at
                ' bar 25 sees 5 and adds none.
                If lLastBuy > lDays Then
                    'add to plot collection
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afVAPB(i), enuPCDChartZone.enuChartZoneSystemPlot)
                End If
                lLastBuy = 0
                GoTo IntoShort
            End If

            'Then Bankers Dream Cross Sig if "Vol Accum Period Bias" < -50
            If afVAPB(i) < -50 Then
                ' Same spacing rule for shorts, using lLastSell and the bars below -50.
                If lLastSell > lDays Then
                    'add to plot collection
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afVAPB(i), enuPCDChartZone.enuChartZoneSystemPlot)
                End If
                lLastSell = 0
                GoTo NoCrossover
            End If
            GoTo NoCrossover

IntoShort:

NoCrossover:

            ' Both branches and the fall-through reach this point, so each bar advances both
            ' counters exactly once, after any reset.
            lLastBuy += 1
            lLastSell += 1
        Next i
    End Sub

End Class
