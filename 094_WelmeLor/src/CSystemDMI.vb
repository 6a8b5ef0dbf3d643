' Turns the +DI and -DI lines of the directional movement indicator into crossover signals for the
' host's system framework. CreateSignals and CreatePlot both hand off to RunSignals. RunSignals
' checks the range against the single Periods parameter, asks the indicator library for ADX, ADXR,
' +DI and -DI over that range, and passes the two DI arrays to GenerateSignalsDMI. Only the
' plotting call then scales the pane from the combined minimum and maximum of ADX, +DI and -DI. It
' then draws both DI lines and the signals with the line settings the constructor declared.
Imports EldeLin

Public Class CSystemDMI
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("DMI Crossover", "DMI", "Buys where +DI rises above -DI and sells where it falls below")
        InitializeDisplaySettings(2, New String() {"+DI", "-DI"})
        ' A single integer parameter, defaulting to 14, reaches RunSignals as nPeriods through
        ' mafParamValue(0).
        InitializeParameters(1, New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger}, _
            New Single() {14})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get

            Dim sDesc As String
            Dim sNativeInfo As String = String.Empty

            ' The When filter runs before the stack unwinds, so it can pass the native exception
            ' pointers and fill sNativeInfo for the log. If it returns False, the exception is not
            ' caught here and travels on to the caller.
            Try
                'Overall code logic step 1
                sDesc = "a Directional Movement +DI/-DI Crossover" 'Overall system - entire code block
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

            Return sDesc
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            Const nMULTIPLIER As Integer = 3
            ' The warmup is three times the Periods value, so an afMaxParm(0) of 14 gives 42
            ' records.
            WarmupPeriod = (CInt(afMaxParm(0)) * nMULTIPLIER)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
        ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty

        Try
            ' With no plot object and bPlot False, RunSignals never touches oPlot on this path.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
        ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty

        Try
            ' The plot pass always covers every record, 0 through NumRec - 1, and draws as it
            ' goes.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
        ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
        ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)

        Dim afADX() As Single
        Dim afADXR() As Single
        Dim afPlusDIP() As Single
        Dim afMinusDIP() As Single
        Dim nPeriods As Integer
        Dim nRecs As Integer
        Dim afGrids(2) As Single
        Dim asGridCaptions(2) As String

        If lEndRec >= lStartRec Then
            nPeriods = CInt(mafParamValue(0))
            ' The count is inclusive, so records 0 to 9 give nRecs 10.
            nRecs = lEndRec - lStartRec + 1

            ' Too few records for one period ends the run with no signals. An nRecs of 10 is below
            ' a Periods of 14 and exits here.
            If (nRecs <= 0) Or (nPeriods < 1) Or (nRecs < nPeriods) Then
                Exit Sub
            End If

            Dim nStartIndex As Integer
            Dim fZoneMin As Single = 0.0
            Dim fZoneMax As Single = 0.0

            '1/3 signals

            If oIndicators.indADX(lStartRec, nRecs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nPeriods, afADX, afADXR, afPlusDIP, afMinusDIP) = True Then
                ' The output arrays are only used when the library call succeeds, and they are
                ' read by record number from here on. A False result leaves no signals and no
                ' plot.
                GenerateSignalsDMI(nPeriods, lStartRec, lEndRec, afPlusDIP, afMinusDIP, oSignals)

                If bPlot = True Then
                    nStartIndex = WelmeLor.GetStartIndex(afADX)


                    Dim afTempArray() As Single
                    Dim afMinArray() As Single
                    Dim afMaxArray() As Single

                    ' The minimum and maximum arrays are built pairwise, first ADX with +DI and
                    ' then that result with -DI. Each element therefore holds the extreme of all
                    ' three lines at that record.
                    afMinArray = oIndicators.indMinArray(lStartRec, nRecs, afADX, afPlusDIP)
                    afMaxArray = oIndicators.indMaxArray(lStartRec, nRecs, afADX, afPlusDIP)

                    afMinArray = oIndicators.indMinArray(lStartRec, nRecs, afMinArray, afMinusDIP)
                    afMaxArray = oIndicators.indMaxArray(lStartRec, nRecs, afMaxArray, afMinusDIP)

                    ' The low end of the scale skips the first nStartIndex records, using the
                    ' offset WelmeLor.GetStartIndex returned for the ADX array, while the high end
                    ' uses the whole range.
                    fZoneMin = oIndicators.indMin(lStartRec + nStartIndex, nRecs - nStartIndex, afMinArray)
                    fZoneMax = oIndicators.indMax(lStartRec, nRecs, afMaxArray)

                    ' afTempArray gets upper bound lEndRec and is passed, with afMaxArray, to
                    ' every drawing call below.
                    ReDim afTempArray(lEndRec)
                    afGrids(0) = fZoneMin
                    afGrids(1) = fZoneMax

                    asGridCaptions(0) = ""
                    asGridCaptions(1) = ""

                    ' Two grid lines with empty captions mark the lowest and highest values found.
                    Call oPlot.PlotFullScaleCustom(2, afGrids, asGridCaptions, afTempArray, afMaxArray, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                    nStartIndex = WelmeLor.GetStartIndex(afPlusDIP)
                    ' Each DI line starts at its own offset and uses line settings 0 and 1, in the
                    ' order the constructor named them.
                    oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afPlusDIP, manLineColor(0), manLineStyle(0), manLineWidth(0), afTempArray, afMaxArray)

                    nStartIndex = WelmeLor.GetStartIndex(afMinusDIP)
                    oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afMinusDIP, manLineColor(1), manLineStyle(1), manLineWidth(1), afTempArray, afMaxArray)

                    oPlot.PlotFullSignals(oSignals, afTempArray, afMaxArray)

                End If
            End If

        End If
    End Sub

    Private Shared Sub GenerateSignalsDMI(ByVal nPeriods As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef afPlusDIP() As Single, ByRef afMinusDIP() As Single, ByVal oSignals As EldeLin.CSignalsBase)
        Dim fPrevPlusDI As Single
        Dim fPrevMinusDI As Single
        Dim lRec As Integer

        ' Raising the start keeps nStartRec - 1 a valid index, since RunSignals has already made
        ' sure nPeriods is at least 1.
        If nStartRec < nPeriods Then
            nStartRec = nPeriods
        End If

        ' The first bar tested is compared with the bar just before it.
        fPrevPlusDI = afPlusDIP(nStartRec - 1)
        fPrevMinusDI = afMinusDIP(nStartRec - 1)

        ' The start is raised to at least nPeriods. With nPeriods 14 and nStartRec 0, the scan
        ' starts at record 14.
        For lRec = nStartRec To nEndRec
            'Overall code logic step 3
            If (fPrevPlusDI < fPrevMinusDI) And (afPlusDIP(lRec) > afMinusDIP(lRec)) Then  'Overall system - 1 of 3 signals
                ' A long needs +DI below -DI on the reference bar and above it now, and is placed
                ' at the +DI value. For example, 20 under 25 followed by 27 over 22 gives a long
                ' at 27.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afPlusDIP(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
            ElseIf (fPrevPlusDI > fPrevMinusDI) And (afPlusDIP(lRec) < afMinusDIP(lRec)) Then  'Overall system - 1 of 3 signals
                ' A short is the mirror case and is placed at the -DI value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afMinusDIP(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
            End If

            ' Bars where the two lines are equal do not replace the reference values, so a cross
            ' through a tie still counts. The sequence 20/25, then 23/23, then 26/22 gives a long
            ' on the third bar.
            If afPlusDIP(lRec) <> afMinusDIP(lRec) Then
                fPrevPlusDI = afPlusDIP(lRec)
                fPrevMinusDI = afMinusDIP(lRec)
            End If
        Next lRec
    End Sub

End Class
