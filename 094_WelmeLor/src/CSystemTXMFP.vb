' Builds an oscillator system that averages three Trix-Momentum series of the close, computed with
' periods 8, 13 and 21, and marks long and short signals where that average turns back toward
' zero. CreateSignals and CreatePlot both call RunSignals, which computes the three series, fills
' the average and passes it to GenerateSignalsTXMFP. Only the plotting call also draws the scale,
' the line and the signal arrows. The warm-up of 23 bars is fixed, so no parameter values are
' needed, and the average array holds Single.MinValue across the warm-up before real values begin.
Imports EldeLin

Public Class CSystemTXMFP
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system and its lines for the host, in the order the code reads manLine*(0..0); it has no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Trix-Momentum Fibonacci Peak", "TXMFP", "Average of Trix-Momentum 8, 13 and 21 turning back toward zero")
        InitializeDisplaySettings(1, New String() {"Average Trix-Momentum"})
        ' Zero parameters are declared, so this class never reads mafParamValue and its warm-up
        ' does not depend on user input.
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim exceptionText As String = String.Empty
            Try
                AdvisorText = "a Trix-Momentum Fibonacci Peak"
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
                ' Exceptions that the native-exception filter accepts are logged with the captured
                ' native stack and not rethrown, so the property then returns Nothing.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim exceptionText As String = String.Empty
        Try
            ' Fixed warm-up of 23 bars whatever afMaxParm holds; RunSignals calls this with an
            ' unset array, which is never read here.
            Return 23
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim exceptionText As String = String.Empty
        Try
            ' Signals only, over the caller's record range; passing Nothing and False skips every
            ' plotting step.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim exceptionText As String = String.Empty
        Try
            ' Plotting runs over every record, 0 through NumRec - 1, and regenerates the signals
            ' on that full range.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afTrixMomentum5() As Single = Nothing, afTrixMomentum13() As Single = Nothing _
          , afTrixMomentum21() As Single = Nothing, afAvg() As Single = Nothing
        Dim aiPlotOffset(2) As Single, atxLabels(2) As String
        Dim fScaleMin As Single, fScaleMax As Single
        Dim lWarmUpPeriod As Integer, lNumRecs As Integer, i As Integer
        Dim tmpArray() As Single = Nothing
        With Me
            lWarmUpPeriod = .WarmupPeriod(tmpArray)
            lNumRecs = lEndRec - lStartRec + 1 'calculate the record to proceed
            ' Needs at least 23 records and a non-negative, ordered range; otherwise nothing is
            ' computed, added or plotted.
            If lNumRecs >= .WarmupPeriod(tmpArray) AndAlso lEndRec >= 0 AndAlso lStartRec >= 0 AndAlso lStartRec <= lEndRec Then

                'Compute the Trix-Momentum Fibonacci Peak
                '3 lines - TXMP(13) = MFTP(13)

                If oIndicators.indTrixMomentum(lStartRec, lNumRecs, oDP.ArrClose(), 8, afTrixMomentum5) Then
                    ' Each indTrixMomentum call must report success before the next one runs; a
                    ' failure in any of the three leaves the average uncomputed and adds no
                    ' signals.
                    If oIndicators.indTrixMomentum(lStartRec, lNumRecs, oDP.ArrClose(), 13, afTrixMomentum13) Then
                        If oIndicators.indTrixMomentum(lStartRec, lNumRecs, oDP.ArrClose(), 21, afTrixMomentum21) Then
                            ' Sized by lEndRec rather than lNumRecs so the average is indexed by
                            ' absolute record number, like the indicator arrays read in the loop
                            ' below.
                            ReDim afAvg(lEndRec)
                            For i = lStartRec To lStartRec + lWarmUpPeriod - 1
                                afAvg(i) = Single.MinValue
                            Next
                            ' Starts one bar before the warm-up ends, overwriting that
                            ' Single.MinValue, because the first comparison in
                            ' GenerateSignalsTXMFP reads afAvg(i - 1) there. Example: lStartRec 0
                            ' leaves sentinels at 0..21, real averages from 22, and signals tested
                            ' from 23.
                            For i = lStartRec + lWarmUpPeriod - 1 To lEndRec
                                afAvg(i) = (afTrixMomentum5(i) + afTrixMomentum13(i) + afTrixMomentum21(i)) / 3
                            Next i

                            'generate signals
                            GenerateSignalsTXMFP(lStartRec + lWarmUpPeriod, lEndRec, afAvg, oSignals)

                            If bPlot Then
                                'plot indicator
                                'compute scale minimum
                                i = lWarmUpPeriod
                                ' The minimum starts after the warm-up so the Single.MinValue fill
                                ' cannot become the scale floor; the maximum can scan the whole
                                ' range because that fill never exceeds a real value.
                                fScaleMin = oIndicators.indMin(lStartRec + i, lNumRecs - i, afAvg)
                                fScaleMax = oIndicators.indMax(lStartRec, lNumRecs, afAvg)
                                ' A flat average would give a zero-height scale, so it is widened
                                ' by 1 on each side, e.g. 0.5..0.5 becomes -0.5..1.5.
                                If fScaleMin = fScaleMax Then
                                    fScaleMin -= 1
                                    fScaleMax += 1
                                End If
                                ' Three scale offsets: a labelled zero line plus unlabelled
                                ' markers at the computed minimum and maximum.
                                aiPlotOffset(0) = 0 : atxLabels(0) = CStr(0)
                                aiPlotOffset(1) = fScaleMin : atxLabels(1) = ""
                                aiPlotOffset(2) = fScaleMax : atxLabels(2) = ""
                                oPlot.PlotFullScaleCustom(3, aiPlotOffset, atxLabels, afAvg, afAvg, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                                oPlot.PlotFullIndicator(lStartRec + i, lEndRec, afAvg, manLineColor(0), manLineStyle(0) _
                                  , manLineWidth(0), afAvg, afAvg)

                                'Now PLOT the entry/exit signals drawing the "buy" and "sell" arrows
                                'and as VERTICAL lines the entry/stoploss/recovery value on the main chart
                                oPlot.PlotFullSignals(oSignals, afAvg, afAvg)
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each bar is compared with the one before, so nStartRec must be at least one past the first
    ''' real average. lLastPosition starts at 0, so the first signal may go either way; after that,
    ''' directions must alternate, and the bar after any signal is skipped. Example: -0.4 then -0.2
    ''' adds a long at the second bar; a later fall from 0.3 to 0.1 adds a short.
    ''' </summary>
    Private Shared Sub GenerateSignalsTXMFP(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afAvg() As Single, ByVal oSignals As CSignalsBase)
        Dim lLastPosition As Integer, i As Integer, bSkipNextSignal As Boolean

        For i = nStartRec To nEndRec

            If (bSkipNextSignal) Then
                bSkipNextSignal = False
                GoTo NextCycle
            End If

            ' Long when the previous average is below zero and the current one is higher, i.e. the
            ' average turns up toward zero from below.
            If (lLastPosition <> 1) AndAlso (afAvg(i - 1) < 0) AndAlso (afAvg(i) > afAvg(i - 1)) Then 'then turn long
                bSkipNextSignal = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afAvg(i), enuPCDChartZone.enuChartZoneSystemPlot)
                lLastPosition = 1
                GoTo NextCycle
            End If

            ' Short mirrors the long test: previous average above zero and current lower; a
            ' previous value of exactly zero matches neither.
            If (lLastPosition <> -1) AndAlso (afAvg(i - 1) > 0) AndAlso (afAvg(i) < afAvg(i - 1)) Then 'then turn short
                bSkipNextSignal = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afAvg(i), enuPCDChartZone.enuChartZoneSystemPlot)
                lLastPosition = -1
                GoTo NextCycle
            End If
NextCycle:
        Next i
    End Sub
End Class
