' Builds a divergence system that compares the close with volume accumulation. RunSignals computes
' volume accumulation from record 0 through lEndRec and runs indZigZagOld over it with a 25
' percent zone. The resulting waves, the close, the indicator and all three display lines go to
' the base GenericDivergence, together with the requested range, both deviation parameters and the
' plot flag. When plotting, the indicator line, its min/max scale and the signals are drawn from
' the offset that GetStartIndex returns.
Imports EldeLin

Public Class CSystemVAPD2
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Volume Accumulation Divergence", "VAPD2", "Divergences between the close and volume accumulation")
        InitializeDisplaySettings(3, New String() {"Volume Accumulation", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Periods", "Deviation At Top", "Deviation At Bottom"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 0, 0})
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim exceptionText As String = String.Empty
        Try
            ' The warm-up equals Periods only; the two deviation parameters do not lengthen it.
            Return CInt(afMaxParm(0))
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

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim lPeriods As Integer, lDevAtTop As Integer, lDevAtBottom As Integer, lVolAvgType As Integer
        Dim lNumRecs As Integer, afVAPB() As Single = Nothing, alDiver() As Integer = Nothing, alNumOfWaves() As Integer = Nothing
        Dim iPlotOffset(2) As Single, atxLabels(2) As String
        Dim fScaleMin As Single, fScaleMax As Single, lStartIndexShort As Integer
        Dim fChartZonePercent As Single

        ' A negative or reversed range skips all work, so no signals are added.
        If (lEndRec >= 0) AndAlso (lStartRec >= 0) AndAlso lStartRec <= lEndRec Then

            ' Each Single parameter is rounded with CInt; the deviation values are passed on
            ' unchanged to GenericDivergence.
            lPeriods = CInt(mafParamValue(0))
            lDevAtTop = CInt(mafParamValue(1))
            lDevAtBottom = CInt(mafParamValue(2))

            'constant for simple moving average
            lVolAvgType = 1

            'calculate the record to proceed
            lNumRecs = (lEndRec - lStartRec) + 1

            'setting the chart zone
            fChartZonePercent = 25

            'compute minimum and maximum
            If lNumRecs > 0 Then

                ' Starts at record 0 rather than lStartRec, so bars before the requested range
                ' feed both the accumulation and the zigzag; lStartRec only bounds the divergence
                ' range and the plot.
                If oIndicators.indVolAccumulation(0, lEndRec + 1, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), lPeriods, lVolAvgType, afVAPB) Then
                    ' afVAPB is passed as both inputs of indZigZagOld; alDiver and alNumOfWaves
                    ' are its outputs and go straight to GenericDivergence.
                    If oIndicators.indZigZagOld(0, lEndRec + 1, afVAPB, afVAPB, fChartZonePercent, alDiver, alNumOfWaves) Then
                        GenericDivergence(lStartRec, lEndRec, lDevAtTop, lDevAtBottom, alDiver, alNumOfWaves, oDP.ArrClose, afVAPB, bPlot, afVAPB, afVAPB, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

                        If (bPlot) Then
                            'plot indicator
                            'compute scale minimum
                            lStartIndexShort = GetStartIndex(afVAPB)
                            ' The minimum and the maximum both start at the GetStartIndex
                            ' offset.
                            fScaleMin = oIndicators.indMin(lStartRec + lStartIndexShort, lNumRecs - lStartIndexShort, afVAPB)
                            fScaleMax = oIndicators.indMax(lStartRec + lStartIndexShort, lNumRecs - lStartIndexShort, afVAPB)
                            ' Two unlabelled offsets at the minimum and maximum, with no zero line
                            ' and no widening when the two are equal.
                            iPlotOffset(0) = fScaleMin : atxLabels(0) = ""
                            iPlotOffset(1) = fScaleMax : atxLabels(1) = ""
                            oPlot.PlotFullScaleCustom(2, iPlotOffset, atxLabels, afVAPB, afVAPB, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                            oPlot.PlotFullIndicator(lStartRec + lStartIndexShort, lEndRec, afVAPB, manLineColor(0), manLineStyle(0) _
                              , manLineWidth(0), afVAPB, afVAPB)

                            'Now PLOT the entry/exit signals drawing the "buy" and "sell" arrows
                            'and as VERTICAL lines the entry/stoploss/recovery value on the main chart
                            oPlot.PlotFullSignals(oSignals, afVAPB, afVAPB)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
