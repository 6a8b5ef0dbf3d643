''' <summary>
''' Builds a trend system that watches for a closing-price peak or trough. It then signals when
''' price keeps moving away from that point for a set number of consecutive bars while volume rises
''' faster than a tolerance share of its moving average. CreateSignals and CreatePlot both call
''' RunSignals, which gets the volume simple moving average from the indicator library. RunSignals
''' passes that average, with closes and volumes, to GenerateSignalsVOLT. That routine scans the
''' bars once, carrying a down or up state and a run count from bar to bar. It adds short or long
''' signals and, when plotting, draws a volume line at each signal bar.
''' </summary>
Public Class CSystemVOLT
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Volume Thrust", "VOLT", "Price thrust with volume rising faster than the tolerance")
        InitializeDisplaySettings(1, New String() {"Volume"})
        ' Defaults are Tolerance 10 percent, Bars 3 and Volume Periods 10. The tolerance is
        ' divided by 100 when read, so 10 becomes 0.1.
        InitializeParameters(3, New String() {"Tolerance %", "Bars", "Volume Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {10, 3, 10})
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const cTheModuleName As String = "CSystemVOLT.WarmupPeriod"
        Dim lPeriods As Integer
        Dim sNativeStack As String = String.Empty

        'determine the max lPeriods pre-calc'ed
        'this is to make sure that there's enough data collected before needed value
        'in the array
        Try
            ' Only the volume average period sets the warmup, 10 with the defaults. If the
            ' conversion throws and the filter accepts the exception, 0 is returned.
            lPeriods = CInt(afMaxParm(2))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
        Return lPeriods
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Const cTheModuleName As String = "CSystemVOLT.CreateSignals"
        Dim sNativeStack As String = String.Empty

        Try
            ' Nothing and False tell RunSignals to add signals for the requested range only and
            ' draw nothing.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Const cTheModuleName As String = "CSystemVOLT.CreatePlot"
        Dim sNativeStack As String = String.Empty

        Try
            ' Plotting reruns the whole data set, records 0 through NumRec - 1.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Const cTheModuleName As String = "CSystemVOLT.RunSignals"
        Const cNumPanes As Integer = 4
        Const cNumLines As Integer = 1
        Dim fTol As Single
        Dim lCSB As Integer
        Dim lVM1 As Integer
        Dim lLength As Integer
        Dim afSMA As Single()
        Dim afPrice(cNumPanes - 1) As Single
        Dim asPaneLabels(cNumPanes - 1) As String

        'get parameters
        fTol = mafParamValue(0) / 100
        lCSB = CInt(mafParamValue(1))
        ' lCSB is the number of consecutive qualifying bars needed and lVM1 is the averaging
        ' period; CInt rounds both.
        lVM1 = CInt(mafParamValue(2))

        'init local variables
        lLength = lEndRec - lStartRec + 1

        'make sure we have enough records
        If lLength <= 0 Then Exit Sub

        'calculate sma
        If oIndicators.indSimpleMovAvg(lStartRec, lLength, oDP.ArrVolume, lVM1, afSMA) = False Then Exit Sub

        'calculate conditions
        GenerateSignalsVOLT(lVM1, fTol, lCSB, lStartRec, lEndRec, oDP.ArrClose, oDP.ArrVolume, afSMA, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

        'plot conditions/signals
        If bPlot = True Then
            'set up array for full scale plots
            afPrice(0) = 0
            asPaneLabels(0) = CStr(0)

            'plot full scale signals
            Call oPlot.PlotVolumeSignals(oSignals)
        End If
    End Sub

    ''' <summary>
    ''' Scans from lStartRec + lVM1, where the volume average is available, to lEndRec. bDown and
    ''' bUp start False on each call and persist from bar to bar. A peak or trough arms one
    ''' direction, and each later bar either extends the run, resets only the count, or disarms it.
    ''' </summary>
    Private Shared Sub GenerateSignalsVOLT(ByVal lVM1 As Integer, _
                   ByVal fTol As Single, _
                   ByVal lTSB As Integer, _
                   ByVal lStartRec As Integer, _
                   ByVal lEndRec As Integer, _
                   ByVal afClose() As Single, _
                   ByVal afVolume() As Single, _
                   ByRef afAverage() As Single, _
                   ByVal oSignals As EldeLin.CSignalsBase, _
                   ByVal oPlot As EldeLin.CSystemPlotBase, _
                   ByVal bPlot As Boolean, _
                   ByVal anLineColor() As Integer, _
                   ByVal anLineStyle() As EldeLin.enuLineStyle, _
                   ByVal anLineWidth() As Short)
        Const cTheModuleName As String = "CSystemVOLT.GenerateSignals"
        Dim lLoop As Integer
        Dim bDown As Boolean
        Dim bUp As Boolean
        ' Counts consecutive armed bars that passed both the price and volume tests. A bar that
        ' fails the volume test resets it to 0 without disarming.
        Dim lGreaterCount As Integer

        'begin main loop
        For lLoop = lStartRec + lVM1 To lEndRec

            'sniff for price peaks
            If afClose(lLoop - 2) < afClose(lLoop - 1) AndAlso afClose(lLoop) < afClose(lLoop - 1) Then
                ' A close at lLoop - 1 above both neighbours is a peak, so the down side is armed
                ' and the up side cleared, leaving one direction active. The peak test takes
                ' priority over the bDown branch, so counting starts on the bar after the one that
                ' revealed the peak.
                bDown = True
                bUp = False
                lGreaterCount = 0
                'sniff for price troughs
            ElseIf afClose(lLoop - 2) > afClose(lLoop - 1) AndAlso afClose(lLoop) > afClose(lLoop - 1) Then
                ' Mirror case: a trough arms the up side and clears the down side.
                bDown = False
                bUp = True
                lGreaterCount = 0
            ElseIf bDown Then

                'sniff for imporper
                If afClose(lLoop - 1) > afClose(lLoop) Then
                    'check volume criteria
                    If (afVolume(lLoop) - afVolume(lLoop - 1)) / afAverage(lLoop) > fTol Then
                        ' Volume change is measured against the average, not the previous volume.
                        ' With an average of 1000 and volume going from 900 to 1050, the ratio is
                        ' 0.15, which passes a 0.1 tolerance. With Bars 3, three such falling bars
                        ' in a row give a short on the third.
                        lGreaterCount = lGreaterCount + 1
                        'lets see successive number of values greater than the
                        'moving average
                        If lGreaterCount >= lTSB Then
                            'gotta a sell item!
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lLoop, afAverage(lLoop), EldeLin.enuPCDChartZone.enuChartZoneVolumePlot)

                            'reset connt
                            bDown = False

                            'plot columns
                            If bPlot Then
                                ' The line joins the previous and current volume bars to mark the
                                ' bar where the signal fired.
                                oPlot.PlotVolumeLine(lLoop - 1, afVolume(lLoop - 1), lLoop, afVolume(lLoop), anLineColor(0), anLineStyle(0), anLineWidth(0))
                            End If
                        End If
                    Else
                        'not gotta the change
                        lGreaterCount = 0
                    End If
                Else
                    'got improper change, reset
                    bDown = False
                    ' Price stopped falling, so the run ends. Jumping to EndOfLoop simply moves on
                    ' to the next bar, and a new peak is needed before counting resumes.
                    GoTo EndOfLoop
                End If

            ElseIf bUp Then
                'sniff for imporper
                If afClose(lLoop - 1) < afClose(lLoop) Then
                    'check volume criteria
                    If (afVolume(lLoop) - afVolume(lLoop - 1)) / afAverage(lLoop) > fTol Then
                        ' Same volume test as the down side; the count grows only while closes
                        ' keep rising.
                        lGreaterCount = lGreaterCount + 1
                        'lets see successive number of values greater than the
                        'moving average
                        If lGreaterCount >= lTSB Then
                            'gotta a buy item!
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lLoop, afAverage(lLoop), EldeLin.enuPCDChartZone.enuChartZoneVolumePlot)

                            'reset connt
                            bUp = False

                            'plot columns
                            If bPlot Then
                                oPlot.PlotVolumeLine(lLoop - 1, afVolume(lLoop - 1), lLoop, afVolume(lLoop), anLineColor(0), anLineStyle(0), anLineWidth(0))
                            End If
                        End If
                    Else
                        'not gotta the change
                        lGreaterCount = 0
                    End If
                Else
                    'got improper change, reset
                    bUp = False
                    ' A close that fails to rise disarms the up side until a new trough appears.
                    GoTo EndOfLoop
                End If
            End If
EndOfLoop:
        Next lLoop
    End Sub
End Class
