' Builds a single-period Trix-Momentum oscillator system on the close that signals when the
' oscillator turns back toward zero. CreateSignals and CreatePlot both call RunSignals. It
' computes the indicator once and walks it bar by bar, comparing each value with the previous one;
' only when plotting does it also draw the scale, the line and the signal arrows. The Periods
' parameter, 13 by default, sets both the indicator period and the first bar tested, while
' WarmupPeriod reports twice the period value it is given.
Imports EldeLin

Public Class CSystemTXMP
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Trix-Momentum Peak", "TXMP", "Trix-Momentum turning back toward zero")
        InitializeDisplaySettings(1, New String() {"Trix-Momentum"})
        InitializeParameters(1, New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger}, _
            New Single() {13})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim exceptionText As String = String.Empty
            Try
                AdvisorText = "a Trix-Momentum Peak"
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & exceptionText, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim exceptionText As String = String.Empty
        Try
            ' Twice the first parameter value, e.g. 13 gives 26; RunSignals itself skips only
            ' lPeriod bars and does not call this.
            Return CInt(afMaxParm(0) * 2)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), exceptionText)
            ' If the filter accepts an exception, it is logged and not rethrown, so the function
            ' returns 0.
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

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afTrixMomentum() As Single = Nothing, fTrixMomentum1 As Single, lPeriod As Integer, i As Integer
        Dim lNumRecs As Integer, lSignal As Integer, bSkipNextSignal As Boolean
        Dim dMinimum As Single, dMaximum As Single, lStartIndex As Integer
        Dim aiPlotOffset(2) As Single, atxLabels(2) As String

        ' The Single parameter is converted with CInt, which rounds to a whole period count.
        lPeriod = CInt(mafParamValue(0))
        lNumRecs = lEndRec - lStartRec + 1

        'abort if not enough bars
        If lNumRecs <= 0 Or lNumRecs <= lPeriod Then Exit Sub

        'Compute the Trix-Momentum Peak
        If oIndicators.indTrixMomentum(lStartRec, lNumRecs, oDP.ArrClose(), lPeriod, afTrixMomentum) Then

            'Initialize variables
            fTrixMomentum1 = afTrixMomentum(lStartRec + lPeriod - 1)

            'loop thru range and generate signals
            For i = lStartRec + lPeriod To lEndRec

                ' fTrixMomentum1 holds the previous bar's value, seeded from lStartRec + lPeriod -
                ' 1 so the first tested bar has a predecessor; e.g. period 13 from record 0 seeds
                ' at 12 and tests from 13. After a signal the next bar is skipped, but NextCycle
                ' still shifts its value in.
                If (bSkipNextSignal) Then
                    bSkipNextSignal = False
                    GoTo NextCycle
                End If

                'test for buy setup
                If (fTrixMomentum1 < 0) Then
                    ' Long when the previous value is negative and the current one is higher; a
                    ' previous value of Single.MinValue is never taken as a turn. lSignal blocks a
                    ' second long until a short has been added.
                    If (afTrixMomentum(i) > fTrixMomentum1) AndAlso (fTrixMomentum1 <> Single.MinValue) Then
                        'Then EXIT SHORT
                        'Then ENTER LONG BUY
                        If lSignal <> 1 Then
                            bSkipNextSignal = True
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afTrixMomentum(i), enuPCDChartZone.enuChartZoneSystemPlot)
                            lSignal = 1
                        End If
                    End If
                Else
                    'test for sell setup
                    If (fTrixMomentum1 > 0) Then
                        ' Mirrors the long test with positive values and Single.MaxValue; a
                        ' previous value of exactly zero tests neither side.
                        If (afTrixMomentum(i) < fTrixMomentum1) AndAlso (fTrixMomentum1 <> Single.MaxValue) Then
                            'Then EXIT LONG
                            'Then ENTER SHORT SELL
                            If lSignal <> -1 Then
                                bSkipNextSignal = True
                                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afTrixMomentum(i), enuPCDChartZone.enuChartZoneSystemPlot)
                                lSignal = -1
                            End If
                        End If
                    End If
                End If
' Every bar, including a skipped one, reaches this label, so each comparison uses the immediately
' preceding bar.
NextCycle:

                'shift position
                fTrixMomentum1 = afTrixMomentum(i)
            Next

            If (bPlot) Then
                'plot indicator

                'compute scale minimum
                lStartIndex = GetStartIndex(afTrixMomentum)
                ' The minimum and the plotted line start at the GetStartIndex offset, while the
                ' maximum scans the whole range.
                dMinimum = oIndicators.indMin(lStartRec + lStartIndex, lNumRecs - lStartIndex, afTrixMomentum)
                dMaximum = oIndicators.indMax(lStartRec, lNumRecs, afTrixMomentum)
                ' A flat series would give a zero-height scale, so it is widened by 1 on each
                ' side.
                If dMinimum = dMaximum Then
                    dMinimum -= 1
                    dMaximum += 1
                End If
                ' A labelled zero line plus unlabelled markers at the minimum and maximum.
                aiPlotOffset(0) = 0 : atxLabels(0) = CStr(0)
                aiPlotOffset(1) = dMinimum : atxLabels(1) = ""
                aiPlotOffset(2) = dMaximum : atxLabels(2) = ""
                oPlot.PlotFullScaleCustom(3, aiPlotOffset, atxLabels, afTrixMomentum, afTrixMomentum, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afTrixMomentum, manLineColor(0), manLineStyle(0) _
                  , manLineWidth(0), afTrixMomentum, afTrixMomentum)

                'Now PLOT the entry/exit signals drawing the "buy" and "sell" arrows
                'and as VERTICAL lines the entry/stoploss/recovery value on the main chart
                oPlot.PlotFullSignals(oSignals, afTrixMomentum, afTrixMomentum)

            End If
        End If
    End Sub

End Class
