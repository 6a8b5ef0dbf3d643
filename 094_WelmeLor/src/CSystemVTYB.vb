''' <summary>
''' Signals on every bar whose close reaches the upper or lower band of a volatility breakout range.
''' </summary>
Public Class CSystemVTYB
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Volatility Breakout", "VTYB", "Close reaching a band of the volatility breakout range")
        InitializeDisplaySettings(2, New String() {"Upper Band", "Lower Band"})
        InitializeParameters(2, New String() {"Periods", "Range"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
            New Single() {10, 1})
    End Sub

    ''' <summary>
    ''' Needs one record more than the largest Periods value, so a maximum of 10 gives 11. If the
    ''' conversion throws and the filter accepts the exception, the error is logged and 0 is
    ''' returned, because lPeriods keeps its default value.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const cTheModuleName As String = "CSystemVTYB.WarmupPeriod"
        Dim lPeriods As Integer
        Dim sNativeStack As String = String.Empty

        Try
            ' One record more than the period.
            lPeriods = CInt(afMaxParm(0)) + 1
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
        Return lPeriods
    End Function

    ''' <summary>
    ''' Finds signals for the requested records only. Passing Nothing as the plot object works
    ''' because bPlot is False, so RunSignals never touches oPlot.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Const cTheModuleName As String = "CSystemVTYB.CreateSignals"
        Dim sNativeStack As String = String.Empty

        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            ' Only exceptions for which FilterNativeException returns True are caught and logged
            ' here. Any other exception leaves the method to the caller.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Covers every record in the data, 0 through NumRec - 1, and draws the bands and signals as
    ''' well as creating them.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Const cTheModuleName As String = "CSystemVTYB.CreatePlot"
        Dim sNativeStack As String = String.Empty

        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by CreateSignals and CreatePlot. It reads the parameters, computes the bands and
    ''' signals through GenerateSignalsVTYB, and plots only when bPlot is True.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Const cTheModuleName As String = "CSystemVTYB.RunSignals"
        Dim lPeriods As Integer
        Dim lLength As Integer
        Dim fRange As Single
        Dim afUpperThermo() As Single
        Dim afLowerThermo() As Single
        Dim afRange() As Single

        'get parameters
        lPeriods = CInt(mafParamValue(0))
        ' The check below needs at least lPeriods + 1 records. With Periods 10, records 0 to 9
        ' give a length of 10 and nothing is done, while records 0 to 10 give 11 and the run goes
        ' ahead.
        fRange = mafParamValue(1)

        'init local variables
        lLength = lEndRec - lStartRec + 1

        'check to make sure we have enough data
        If lLength <= 0 Or lLength <= lPeriods Then Exit Sub

        'calculate VTY range
        If GenerateSignalsVTYB(lPeriods, lStartRec, lEndRec, fRange, afUpperThermo, afLowerThermo, afRange, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oSignals, oIndicators) = False Then Exit Sub

        'plot
        If bPlot = True Then
            ' Bands are drawn from one record after the first bar tested for signals.
            Call oPlot.PlotPriceIndicator(lStartRec + lPeriods + 1, lEndRec, afUpperThermo, manLineColor(0), manLineStyle(0), manLineWidth(0))
            Call oPlot.PlotPriceIndicator(lStartRec + lPeriods + 1, lEndRec, afLowerThermo, manLineColor(1), manLineStyle(1), manLineWidth(1))
            ' Draws the signals that GenerateSignalsVTYB added to this same oSignals object.
            Call oPlot.PlotVolumeSignals(oSignals)
        End If
    End Sub

    ''' <summary>
    ''' Asks the indicator library to fill afDest1 with the upper band and afDest2 with the lower
    ''' band over the window, then tests each close from lStartRec + lPeriods to lEndRec. The upper
    ''' test comes first, so a close that meets both bands gets only a long signal, and no bar gets
    ''' more than one signal. For example, start 0, periods 10 and end 20 test bars 10 through 20.
    ''' </summary>
    Private Shared Function GenerateSignalsVTYB(ByVal lPeriods As Integer, _
                    ByVal lStartRec As Integer, _
                    ByVal lEndRec As Integer, _
                    ByVal fRange As Single, _
                    ByRef afDest1() As Single, _
                    ByRef afDest2() As Single, _
                    ByRef afRange() As Single, _
                    ByVal afHigh() As Single, _
                    ByVal afLow() As Single, _
                    ByVal afClose() As Single, _
                    ByVal oSignals As EldeLin.CSignalsBase, _
                    ByVal oIndicators As EldeLin.CIndicatorLibBase) As Boolean
        Const cTheModuleName As String = "CSystemVTYB.GenerateSignals"
        Dim i As Integer

        'calculate volatility breakout range
        If oIndicators.indVolatilityBreakoutRange(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, lPeriods, fRange, afDest1, afDest2, afRange) = False Then
            ' When the band calculation fails, no signals are added and RunSignals stops before
            ' plotting.
            Return False
        End If

        'do breakout
        For i = (lStartRec + lPeriods) To lEndRec

            'sniff for up break
            If afClose(i) >= afDest1(i) Then
                ' Signals are placed at the band's level in the price pane.
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, afDest1(i), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
            ElseIf afClose(i) <= afDest2(i) Then
                'sniff for down break out
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, afDest2(i), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
            End If
        Next

        ' True is returned even when no bar produced a signal.
        Return True
    End Function

End Class
