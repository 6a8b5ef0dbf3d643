''' <summary>
''' Emits RSI turning-point signals: a long when the RSI turns up while below the lower level and a
''' short when it turns down while above the upper level, each only after the RSI has first crossed
''' the matching level. CreateSignals and CreatePlot both call RunSignals, the first over the host's
''' range without drawing and the second over every record with drawing, each behind a
''' native-exception filter that logs what it accepts. RunSignals gets the RSI from the indicator
''' library and passes it to GenerateSignalsRSIP, which starts one period into the range. On the
''' plot path it also builds bound arrays and the two level lines.
''' </summary>
Public Class CSystemRSIP
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("RSI Peak", "RSIP", "RSI turning up below the lower level or down above the upper level")
        InitializeDisplaySettings(1, New String() {"RSI"})
        ' Slot order makes mafParamValue(0) the RSI period and mafParamValue(1) and (2) the lower
        ' and upper levels; the defaults are 14, 30 and 70.
        InitializeParameters(3, New String() {"Periods", "Lower Level", "Upper Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 30, 70})
    End Sub

#Region " Configuration "

#Region " AdvisorText "

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sStackTrace As String = String.Empty
            Try
                Return "a Relative Strength Index Peak"
            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try
        End Get
    End Property

#End Region

#Region " WarmupPeriod "

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sStackTrace As String = String.Empty
        ' The warmup is afMaxParm(0), the period slot, rounded by CInt with halves going to even,
        ' so 14.5 gives 14.
        Try
            '* Returns Period 1 (lookback Period) ;
            Return CInt(afMaxParm(0))
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Function

#End Region

#End Region

#Region " CreateSignals "

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sStackTrace As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " CreatePlot "

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sStackTrace As String = String.Empty
        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " RunSignals "

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        '* Variables *
        Dim afDest() As Single                        '* RSI Calculation *
        Dim minParm As Single                         'Lower Signal Level
        Dim maxParm As Single                         'Upper Signal Level
        Dim afLevel(3) As Single
        Dim astrLevelText(3) As String
        Dim lLBPeriod As Integer                      'Lookback Period
        Dim lSigPeriod As Integer                     '* Signal Period *
        Dim lMinMaxWin, lStep As Integer

        '* Get the System Parameters *
        lLBPeriod = CInt(mafParamValue(0))
        minParm = mafParamValue(1)
        maxParm = mafParamValue(2)
        lSigPeriod = lEndRec - lStartRec + 1

        ' Besides needing more records than the period (15 for period 14), a period below 1 is
        ' rejected before any indicator call.
        If lSigPeriod <= 0 Or lLBPeriod < 1 Or lSigPeriod <= lLBPeriod Then
            '* Insufficient Period to process Signal *
        Else
            '* Calculate the RSI Indicator *
            If oIndicators.indRelStrengthIndex(lStartRec, lSigPeriod, oDP.ArrClose, lLBPeriod, afDest) Then
                ' With period 14 and start 0, the reading at index 14 seeds the previous value and
                ' index 15 is the first that can signal.
                GenerateSignalsRSIP(lStartRec + lLBPeriod, lEndRec, minParm, maxParm, afDest, oSignals)

                '* Plot the Indicator on the chart *
                If bPlot Then
                    Dim afDestMin() As Single
                    Dim afDestMax() As Single
                    ' Both arrays hold lEndRec + 1 elements; the minimum starts at 0 and the
                    ' maximum at 100 across the range before indMinArray and indMaxArray, whose
                    ' results replace them and serve as the bounds for the scale, the line and the
                    ' signals.
                    ReDim afDestMin(lEndRec)
                    ReDim afDestMax(lEndRec)
                    For lStep = lStartRec To lEndRec
                        afDestMax(lStep) = 100
                    Next lStep

                    '* Calculate Min Max arrays
                    afDestMin = oIndicators.indMinArray(lStartRec, lSigPeriod, afDestMin, afDest)
                    afDestMax = oIndicators.indMaxArray(lStartRec, lSigPeriod, afDestMax, afDest)

                    ' lMinMaxWin is an offset, added to lStartRec to give the first record of the
                    ' drawn line.
                    lMinMaxWin = GetStartIndex(afDest)
                    Dim fMin As Single = oIndicators.indMin(lStartRec + lMinMaxWin, lSigPeriod - lMinMaxWin, afDest)

                    Dim fMax As Single = oIndicators.indMax(lStartRec, lSigPeriod, afDest)

                    'If the Max and Min Value are the same, we set the Min and Max Limit so that the
                    'indicator line is plotted in the center.
                    If (fMin = fMax) Then
                        fMin = fMin - 1
                        fMax = fMax + 1
                    End If

                    ' Only slots 0 and 1 of the four-slot arrays are used, matching the count of 2
                    ' passed to PlotFullScaleCustom; CStr turns a level of 30 into the label "30".
                    afLevel(0) = minParm
                    astrLevelText(0) = CStr(minParm)
                    afLevel(1) = maxParm
                    astrLevelText(1) = CStr(maxParm)
                    oPlot.PlotFullScaleCustom(2, afLevel, astrLevelText, afDestMin, afDestMax, False, oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))
                    oPlot.PlotFullIndicator(lStartRec + lMinMaxWin, lEndRec, afDest, manLineColor(0), manLineStyle(0), manLineWidth(0), afDestMin, afDestMax)
                    oPlot.PlotFullSignals(oSignals, afDestMin, afDestMax)
                End If
            End If
        End If
    End Sub

#End Region

#Region " GenerateSignalsRSIP "

    ''' <summary>
    ''' Compares each reading with the previous one. A fall through fLevel1 arms bShortSig and a
    ''' rise through fLevel2 arms bLongSig; an armed state then waits for a turn rather than a
    ''' crossing: a long when the previous reading is below fLevel1 and the current one is higher, a
    ''' short when the previous one is above fLevel2 and the current one is lower. The first
    ''' crossing of either kind arms regardless; later a level re-arms only after a signal of the
    ''' kind it feeds.
    ''' </summary>
    Private Shared Sub GenerateSignalsRSIP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single, ByRef fLevel2 As Single, ByRef afDest() As Single, ByVal oSignals As EldeLin.CSignalsBase)
        '*
        '* Variables *
        '*
        Dim bFirstSig As Boolean = True
        Dim sLevel1 As Single                     'Previous value
        Dim lInitSig As Integer                   '1=Long, 2=Short
        Dim bLongSig As Boolean = False              'Long signal active
        Dim bShortSig As Boolean = False             'Short Signal Active
        Dim bSignal, bWasSig As Boolean ' To keep track of the signal
        Dim lStep As Integer

        '* Run the signal
        lStep = lStartRec
        ' An empty range, with lStartRec past lEndRec, skips both the seeding read and the loop.
        If lStep <= lEndRec Then
            sLevel1 = afDest(lStep)
            lStep += 1
        End If
        Do While lStep <= lEndRec                                       'Cycle through price data
            ' Trace with fLevel1 30 and readings 32, 28, 25, 27: 28 arms bShortSig as the first
            ' crossing, 25 keeps falling, and 27 turns up from 25 below 30, so a long is added
            ' there.
            If Not bWasSig AndAlso bShortSig AndAlso sLevel1 < fLevel1 AndAlso afDest(lStep) > sLevel1 Then
                '* Turn up below the Buy Level
                bSignal = True
                ' The RSI reading at this record, not the level, is passed as the signal's value.
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lStep, afDest(lStep), EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                lInitSig = 1
                bShortSig = False
                bLongSig = True
            ElseIf Not bWasSig AndAlso bLongSig AndAlso sLevel1 > fLevel2 AndAlso afDest(lStep) < sLevel1 Then
                '* Turn down above the Sell Level
                bSignal = True
                ' The short leaves the short state armed, so the next turn up below fLevel1 can
                ' add a long without a new crossing.
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lStep, afDest(lStep), EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                lInitSig = 2
                bShortSig = True
                bLongSig = False
            ElseIf sLevel1 > fLevel1 AndAlso afDest(lStep) < fLevel1 Then   ' Cross of Buy Level
                ' Both comparisons are strict, so a move from exactly 30 to 29 with fLevel1 30
                ' does not arm.
                If lInitSig = 1 OrElse bFirstSig Then                       'First Sig is Buy
                    lInitSig = 0                                            'Need re-confirmation
                    bShortSig = True                                        'Set short state
                    bFirstSig = False
                End If
            ElseIf sLevel1 < fLevel2 AndAlso afDest(lStep) > fLevel2 Then ' Cross Sell Level
                If lInitSig = 2 OrElse bFirstSig Then
                    lInitSig = 0
                    bLongSig = True                                         'Buy
                    bFirstSig = False
                End If
            End If
            ' bWasSig lasts exactly one record after a signal, blocking the two signal branches on
            ' the next record while the arming branches still run.
            If bSignal Then                                             'Was it a Signal
                bWasSig = True                                          'Yes Next time through check for a reversal
                bSignal = False                                         'Signal is reversed
            ElseIf bWasSig Then                                         'Was a Signal
                bWasSig = False                                         'No need to check for reversal
            End If
            sLevel1 = afDest(lStep)
            lStep += 1
        Loop
    End Sub

#End Region

End Class
