''' <summary>
''' Looks for a volume capitulation bar, then a reversal bar with a sharp volume drop, then lCSB
''' bars of falling volume with price still moving against the capitulation direction.
''' </summary>
Public Class CSystemVOLC
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Volume Capitulation", "VOLC", "Capitulation bar, reversal bar and falling volume")
        InitializeDisplaySettings(1, New String() {"Volume"})
        InitializeParameters(3, New String() {"Tolerance %", "Bars", "Volume Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {50, 3, 10})
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const cTheModuleName As String = "CSystemVOLC.WarmupPeriod"
        Dim lPeriods As Integer
        Dim sNativeStack As String = String.Empty

        'determine the max lPeriods pre-calc'ed
        'this is to make sure that there's enough data collected before needed value
        'in the array
        Try
            ' The warmup covers both the averaging period and the follow-on bar count.
            lPeriods = CInt(afMaxParm(1)) + CInt(afMaxParm(2))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
        Return lPeriods
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Const cTheModuleName As String = "CSystemVOLC.CreateSignals"
        Dim sNativeStack As String = String.Empty

        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Const cTheModuleName As String = "CSystemVOLC.CreatePlot"
        Dim sNativeStack As String = String.Empty

        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Const cTheModuleName As String = "CSystemVOLC.RunSignals"
        Dim fTol As Single
        Dim lCSB As Integer
        Dim lVM1 As Integer
        Dim lNumRec As Integer
        Dim afSMA As Single()

        'get parameters
        fTol = mafParamValue(0) / 100
        lCSB = CInt(mafParamValue(1))
        lVM1 = CInt(mafParamValue(2))

        'init local variables
        lNumRec = lEndRec - lStartRec + 1

        'check to make sure we have enough data
        If lNumRec <= 0 Or lNumRec <= lVM1 + lCSB Then Exit Sub

        'calculate SMA for VOL
        If oIndicators.indSimpleMovAvg(lStartRec, lNumRec, oDP.ArrVolume, lVM1, afSMA) = False Then Exit Sub

        'calculate
        GenerateSignalsVOLC(lVM1, lCSB, fTol, lStartRec, lEndRec, oDP.ArrClose, oDP.ArrVolume, afSMA, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

        'plot
        If bPlot = True Then
            Call oPlot.PlotVolumeSignals(oSignals)
        End If

    End Sub

    Private Shared Sub GenerateSignalsVOLC(ByVal lVM1 As Integer, _
                   ByVal lCSB As Integer, _
                   ByVal fTol As Single, _
                   ByVal lStartRec As Integer, _
                   ByVal lEndRec As Integer, _
                   ByVal afClose() As Single, _
                   ByVal afVolume() As Single, _
                   ByVal afAverage() As Single, _
                   ByVal oSignals As EldeLin.CSignalsBase, _
                   ByVal oPlot As EldeLin.CSystemPlotBase, _
                   ByVal bPlot As Boolean, _
                   ByVal anLineColor() As Integer, _
                   ByVal anLineStyle() As EldeLin.enuLineStyle, _
                   ByVal anLineWidth() As Short)
        Const cTheModuleName As String = "CSystemVOLC.GenerateSignals"
        Dim lLoop As Integer
        Dim lCount As Integer
        Dim fMax As Single
        Dim iVolUp As Integer
        Dim iVolDown As Integer
        Dim iDir As Integer


        'begin loop
        lLoop = lStartRec + lVM1
        ' Stops lCSB + 1 records early to leave room for the reversal bar and follow-on bars; the
        ' inner steps still check lEndRec themselves.
        Do While lLoop <= lEndRec - lCSB - 1
            'sniff for 'volume capitulation; volume change must be greater than tolerance
            If (afVolume(lLoop) - afVolume(lLoop - 1)) / afAverage(lLoop) > fTol Then
                'determine if it's a volume bottom or a volume top
                If afClose(lLoop) - afClose(lLoop - 1) > 0 Then iVolUp = 1 Else iVolUp = 0
                If afClose(lLoop) - afClose(lLoop - 1) < 0 Then iVolDown = 1 Else iVolDown = 0

                'see what's the direction of volume capitulation
                iDir = iVolUp - iVolDown

                'exit if no direction
                If iDir = 0 Then GoTo NextLoopC2

                'got volume capitulation point
                lLoop = lLoop + 1
                'exit loop if lLoop > lEndRec
                If lLoop > lEndRec Then GoTo StopProcess
                'sniff for price reversal on the next bar
                If (afVolume(lLoop) - afVolume(lLoop - 1)) / afAverage(lLoop) < -fTol AndAlso (afClose(lLoop) - afClose(lLoop - 1)) * iDir < 0 Then
                    'got price reversal
                    'start backwards volume price divergence test
                    'get into loop
                    lLoop = lLoop + 1
                    lCount = 0
                    If lLoop <= lEndRec Then
                        Do While lCount < lCSB
                            ' Each follow-on bar needs lower volume than the one before and a
                            ' close moving against iDir.
                            If afVolume(lLoop) < afVolume(lLoop - 1) AndAlso (afClose(lLoop) - afClose(lLoop - 1)) * iDir < 0 Then
                                lLoop = lLoop + 1
                                lCount = lCount + 1
                                'If loop > endrec then exit
                                If lLoop > lEndRec Then Exit Do
                            Else
                                'exit condition not met
                                Exit Do
                            End If
                        Loop
                    End If

                    'if got through the loop, a buy/sell signal generated
                    If lCount = lCSB Then
                        ' An up capitulation gives a sell and a down one a buy, placed on the last
                        ' bar of the run at the average's value.
                        If iDir = 1 Then
                            'gone through the loop and the divergence condition was met
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lLoop - 1, afAverage(lLoop - 1), EldeLin.enuPCDChartZone.enuChartZoneVolumePlot)
                        Else
                            'gone through the loop and the divergence condition was met
                            oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lLoop - 1, afAverage(lLoop - 1), EldeLin.enuPCDChartZone.enuChartZoneVolumePlot)
                        End If

                        'plot divergences
                        If bPlot Then
                            'find max point
                            fMax = afVolume(lLoop - 3 - lCount)
                            If fMax < afVolume(lLoop - 1) Then fMax = afVolume(lLoop - 1)

                            'draw lines
                            oPlot.PlotVolumeLine(lLoop - 3 - lCount, fMax, lLoop - 2 - lCount, afVolume(lLoop - 2 - lCount), anLineColor(0), anLineStyle(0), anLineWidth(0))
                            oPlot.PlotVolumeLine(lLoop - 2 - lCount, afVolume(lLoop - 2 - lCount), lLoop - 1, fMax, anLineColor(0), anLineStyle(0), anLineWidth(0))
                        End If
                    End If
                End If
            End If
NextLoopC2:
            lLoop = lLoop + 1
        Loop
        Exit Sub
' Reached when a look-ahead passes lEndRec; scanning ends there.
StopProcess:

    End Sub

End Class
