''' <summary>
''' Builds a trend system that puts a band around the closing price, made of a moving average plus
''' and minus a multiple of the standard deviation, and computes a volume accumulation series. It
''' signals when that series changes sign on a bar whose high-low range spans one of the bands.
''' CreateSignals and CreatePlot both funnel into RunSignals: the first covers a caller-given record
''' range without drawing, and the second covers every record with drawing. RunSignals fetches three
''' indicator arrays from the indicator library and hands them to GenerateSignalsVAPTB2, which fills
''' the band arrays and adds signals. Only after that call can the bands be plotted.
''' </summary>
Public Class CSystemVAPTB2
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..3) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Volume Accumulation Band", "VAPTB2", "Volume accumulation changing sign on a bar that straddles a deviation band")
        InitializeDisplaySettings(4, New String() {"Average", "Upper Band", "Lower Band", "Volume Accumulation"})
        ' Defaults are Periods 20, Deviations 2 and VSA Periods 14. Only index 1 is a float, so a
        ' fractional deviation such as 1.5 is kept, while both period counts are rounded by CInt
        ' when read.
        InitializeParameters(3, New String() {"Periods", "Deviations", "VSA Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}, _
            New Single() {20, 2, 14})
    End Sub


    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const cTheModuleName As String = "CSystemVAPTB2.WarmupPeriod"
        Dim lPeriods As Integer
        Dim sNativeStack As String = String.Empty

        Try
            ' Warmup is the longer of the band period and the volume accumulation period, so the
            ' defaults 20 and 14 ask for 20 records. If the conversion throws and the filter
            ' accepts the exception, lPeriods keeps its default 0 and 0 is returned.
            lPeriods = Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(2)))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
        Return lPeriods
    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Const cTheModuleName As String = "CSystemVAPTB2.CreateSignals"
        Dim sNativeStack As String = String.Empty

        Try
            ' Passing Nothing for the plot and False for bPlot makes RunSignals add signals for
            ' the requested range only and skip every drawing call.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Const cTheModuleName As String = "CSystemVAPTB2.CreatePlot"
        Dim sNativeStack As String = String.Empty

        Try
            ' Plotting covers every record, 0 through NumRec - 1, so signals are regenerated over
            ' the whole data set here rather than over the range CreateSignals was given.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Const cTheModuleName As String = "CSystemVAPTB2.RunSignals"
        Const cNumPanes As Integer = 3
        Dim afPrice(cNumPanes - 1) As Single
        Dim asPaneLabels(cNumPanes - 1) As String
        Dim lStartIndex As Integer
        Dim lPeriods As Integer
        Dim fVAPDeviations As Single
        Dim lVAPPeriods As Integer
        Dim lVAPVSAPeriods As Integer
        Dim lNumRec As Integer
        Dim afVAPSMA() As Single
        Dim afVAPStdDev() As Single
        Dim afUpperThermo() As Single
        Dim afLowerThermo() As Single
        Dim afVAPDest() As Single
        Dim fMax As Single
        Dim fMin As Single

        Const cNumLines As Integer = 4
        ' An empty or reversed range returns before any parameter or indicator work.
        If lEndRec < lStartRec Then Exit Sub

        'get parameters
        lPeriods = CInt(mafParamValue(0))
        fVAPDeviations = mafParamValue(1)
        lVAPVSAPeriods = CInt(mafParamValue(2))

        'init local variables
        lVAPPeriods = 1
        ' The record count is inclusive, so records 0 to 99 give 100. The guard below needs more
        ' records than either period, and both periods at least 1. For example, 100 records pass
        ' with Periods 20 and VSA Periods 14, but 20 records fail. lVAPPeriods is fixed at 1 and
        ' goes to indVolAccumulation beside the VSA period.
        lNumRec = lEndRec - lStartRec + 1

        'check for minimum required records
        If lNumRec <= 0 Or lPeriods < 1 Or lNumRec <= lPeriods Or lNumRec <= lVAPVSAPeriods Or lVAPVSAPeriods < 1 Then Exit Sub

        'calculate condition index
        If oIndicators.indVolAccumulation(lStartRec, lNumRec, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), lVAPVSAPeriods, lVAPPeriods, afVAPDest) = False Then Exit Sub

        'calculate moving average of VAP
        If oIndicators.indSimpleMovAvg(lStartRec, lNumRec, oDP.ArrClose(), lPeriods, afVAPSMA) = False Then Exit Sub

        'calculate standard deviation of VAP
        If oIndicators.indStdDev(lStartRec, lNumRec, oDP.ArrClose(), lPeriods, afVAPStdDev) = False Then Exit Sub

        'create signals
        GenerateSignalsVAPTB2(lPeriods, lStartRec, lEndRec, fVAPDeviations, afVAPSMA, afVAPStdDev, afUpperThermo, afLowerThermo, afVAPDest, oDP.ArrHigh, oDP.ArrLow, oSignals)

        ' Everything below reads afUpperThermo and afLowerThermo, which exist only after
        ' GenerateSignalsVAPTB2 has redimensioned them, so plotting must stay after that call.
        If bPlot = True Then
            'find starting record for plot. this is necessary so we don't plot from zero to the indicator start rec
            lStartIndex = modSystemSignals.GetStartIndex(afVAPDest)

            ' The minimum starts at the offset GetStartIndex returns, so leading values before the
            ' accumulation begins stay out of the scale. The maximum below scans the whole range.
            fMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRec - lStartIndex, afVAPDest)
            fMax = oIndicators.indMax(lStartRec, lNumRec, afVAPDest)

            ' A flat series would give a zero-height pane. Widening by 1 each way, for example 5
            ' and 5 becoming 4 and 6, keeps the scale usable.
            If fMin = fMax Then
                fMin = fMin - 1 : fMax = fMax + 1
            End If

            'set up array for full scale plots
            afPrice(0) = 0
            asPaneLabels(0) = CStr(0)

            ' afPrice holds the pane reference values: 0 with its label in slot 0, then the scale
            ' minimum and maximum.
            afPrice(1) = fMin
            afPrice(2) = fMax

            'get starting index to zero value in arrays
            lStartIndex = modSystemSignals.GetStartIndex(afVAPSMA)

            'call plotting routine
            oPlot.PlotPriceIndicator(lStartRec + lStartIndex, lEndRec, afVAPSMA, manLineColor(0), manLineStyle(0), manLineWidth(0))

            'get starting index to zero value in arrays
            lStartIndex = modSystemSignals.GetStartIndex(afUpperThermo)

            'call plotting routine
            oPlot.PlotPriceIndicator(lStartRec + lStartIndex, lEndRec, afUpperThermo, manLineColor(1), manLineStyle(1), manLineWidth(1))

            'get starting index to zero value in arrays
            lStartIndex = modSystemSignals.GetStartIndex(afLowerThermo)

            'call plotting routine
            oPlot.PlotPriceIndicator(lStartRec + lStartIndex, lEndRec, afLowerThermo, manLineColor(2), manLineStyle(2), manLineWidth(2))

            'call plotting routine for condition plot
            oPlot.PlotFullScaleCustom(cNumPanes, afPrice, asPaneLabels, afVAPDest, afVAPDest, True, oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))

            'get starting index to zero value in arrays
            lStartIndex = modSystemSignals.GetStartIndex(afVAPDest)

            'call plotting routine
            oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afVAPDest, manLineColor(cNumLines - 1), manLineStyle(cNumLines - 1), manLineWidth(cNumLines - 1), afVAPDest, afVAPDest)

            ' Signals are drawn last in the full-scale pane, with the volume accumulation array
            ' supplying both scale arrays, as in the calls above.
            Call oPlot.PlotFullSignals(oSignals, afVAPDest, afVAPDest)
        End If

    End Sub


    ''' <summary>
    ''' Receives the simple moving average as afDest1 and the standard deviation as afDest2. It
    ''' fills afDest3 with the upper band and afDest4 with the lower band, then tests each bar from
    ''' the first valid band onward. Both band arrays are ByRef because they are created here and
    ''' read back by RunSignals for plotting.
    ''' </summary>
    Private Shared Sub GenerateSignalsVAPTB2(ByVal lPeriods As Integer, _
                                     ByVal lStartRec As Integer, _
                                     ByVal lEndRec As Integer, _
                                     ByVal fDeviations As Single, _
                                     ByVal afDest1() As Single, _
                                     ByVal afDest2() As Single, _
                                     ByRef afDest3() As Single, _
                                     ByRef afDest4() As Single, _
                                     ByVal afVAPDest() As Single, _
                                     ByVal afHigh() As Single, _
                                     ByVal afLow() As Single, _
                                     ByVal oSignals As EldeLin.CSignalsBase)
        Const cTheModuleName As String = "CSystemVAPTB2.GenerateSignals"
        Dim i As Integer

        ' Sizing to lEndRec lets the bands be indexed by absolute record number, the same way the
        ' indicator arrays are read below.
        ReDim afDest3((lEndRec)), afDest4((lEndRec))

        'make sure arrays have marker value at beginning
        For i = lStartRec To lEndRec
            ' Fills only the first lPeriods - 1 records with Single.MinValue, the marker the rest
            ' of the code treats as no value. With lStartRec 0 and Periods 20, that is records 0
            ' to 18.
            If i >= lStartRec + lPeriods - 1 Then Exit For
            afDest3(i) = Single.MinValue
            afDest4(i) = Single.MinValue
        Next i

        'get upper and lower thermometer lines
        For i = (lStartRec + lPeriods - 1) To lEndRec
            ' Any bar where either input still carries the marker gets a marked band too, so
            ' missing indicator values never become band prices.
            If afDest2(i) = Single.MinValue Or afDest1(i) = Single.MinValue Then
                afDest3(i) = Single.MinValue
                afDest4(i) = Single.MinValue
            Else
                ' With an average of 100, a deviation of 2 and Deviations 2, the bands are 104 and
                ' 96.
                afDest3(i) = afDest1(i) + fDeviations * afDest2(i)
                afDest4(i) = afDest1(i) - fDeviations * afDest2(i)
            End If
        Next

        'sniff for first pop' signal
        For i = (lStartRec + lPeriods - 1) To lEndRec
            If i > lEndRec Then Exit For
            ' Stops at the first bar with a real lower band. If every band is marked, the loop
            ' ends with i at lEndRec + 1 and no bar is tested below.
            If afDest4(i) <> Single.MinValue Then Exit For
        Next i

        Do While i <= lEndRec
            ' A long needs the accumulation to move from zero or below to above zero on a bar
            ' whose low is under the lower band and whose high is over it. For example, lower band
            ' 96, low 95, high 98 and accumulation going from -3 to 5 gives a long. The short
            ' branch mirrors this with the upper band and a move from zero or above to below zero.
            If afVAPDest(i) > 0 AndAlso afVAPDest(i - 1) <= 0 AndAlso afLow(i) < afDest4(i) AndAlso afHigh(i) > afDest4(i) Then
                'up signal
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, afVAPDest(i), EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                ' Each signal is recorded twice: once with its accumulation value for drawing in
                ' the system pane, and once as a plain trade signal.
                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, i)
            ElseIf afVAPDest(i) < 0 AndAlso afVAPDest(i - 1) >= 0 AndAlso afLow(i) < afDest3(i) AndAlso afHigh(i) > afDest3(i) Then
                'down signal
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, afVAPDest(i), EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, i)
            End If
            i = i + 1
        Loop

    End Sub

End Class
