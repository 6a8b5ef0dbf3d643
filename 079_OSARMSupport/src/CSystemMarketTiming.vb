' Builds a band-reversal oscillator system on top of the market timing indicator's values. The
' constructor registers four plot lines and two parameters, Periods and Bandwidth, with the base
' class. CreateSignals and CreatePlot both go through RunSignals. RunSignals fetches the indicator
' series through CMarketIndicator and surrounds it with a moving average plus and minus Bandwidth
' standard deviations. It fires a short when the series turns down from above the upper band and a
' long when it turns up from below the lower band. The first signal record uses the same 28 +
' Periods - 1 formula that WarmupPeriod reports, so the two must change together.
Imports EldeLin

Public Class CSystemMarketTiming
    Inherits CSystemBase

    Public Sub New()
        Dim sDescr As String
        Dim asDisplayNames() As String
        Dim aclrLineColors() As System.Drawing.Color
        Dim aenuLineStyles() As enuLineStyle
        Dim anLineWidths() As Int16
        Dim asParamNames() As String
        Dim aenuParamTypes() As enuParamType
        Dim afMaxParmVals() As Single
        Dim afSysParamValue() As Single
        Dim afSysParamStep() As Single
        Dim afSysParamPrecision() As Single
        Dim afSysParamIncrement() As Single
        Dim abDecreasing() As Boolean

        sDescr = "This system fires signals based on the market timing indicator."

        ' Display slots are positional: RunSignals draws slot 0 with the indicator series, 1 with
        ' the moving average, 2 with the upper band and 3 with the lower band, so the names,
        ' colors, styles and widths below must keep this order.
        ReDim asDisplayNames(3)
        asDisplayNames(0) = "Market Timing"
        asDisplayNames(1) = "Moving Average"
        asDisplayNames(2) = "Upper Band"
        asDisplayNames(3) = "Lower Band"

        ReDim aclrLineColors(3)
        aclrLineColors(0) = System.Drawing.Color.Blue
        aclrLineColors(1) = System.Drawing.Color.Gray
        aclrLineColors(2) = System.Drawing.Color.Red
        aclrLineColors(3) = System.Drawing.Color.Green

        ReDim aenuLineStyles(3)
        aenuLineStyles(0) = enuLineStyle.enuLineStyleSolid
        aenuLineStyles(1) = enuLineStyle.enuLineStyleSolid
        aenuLineStyles(2) = enuLineStyle.enuLineStyleSolid
        aenuLineStyles(3) = enuLineStyle.enuLineStyleSolid

        ReDim anLineWidths(3)
        anLineWidths(0) = 1
        anLineWidths(1) = 1
        anLineWidths(2) = 1
        anLineWidths(3) = 1

        ' Parameter 0 (Periods) and parameter 1 (Bandwidth) are read back through ParameterValue
        ' by these indexes in ValidParameters and RunSignals, and every per-parameter array below
        ' is indexed the same way.
        ReDim asParamNames(1)
        asParamNames(0) = "Periods"
        asParamNames(1) = "Bandwidth"

        ReDim aenuParamTypes(1)
        aenuParamTypes(0) = enuParamType.enuParamTypeInteger
        aenuParamTypes(1) = enuParamType.enuParamTypeFloat

        ReDim afMaxParmVals(1)
        afMaxParmVals(0) = 100
        afMaxParmVals(1) = 1.5

        ReDim afSysParamValue(1)
        afSysParamValue(0) = 1
        afSysParamValue(1) = 0

        ReDim afSysParamStep(1)
        afSysParamStep(0) = 250
        afSysParamStep(1) = 5

        ReDim afSysParamPrecision(1)
        afSysParamPrecision(0) = 1
        afSysParamPrecision(1) = 0

        ReDim afSysParamStep(1)
        afSysParamStep(0) = 250
        afSysParamStep(1) = 5

        ReDim afSysParamIncrement(1)
        afSysParamIncrement(0) = 10
        afSysParamIncrement(1) = 0.25

        ReDim abDecreasing(1)
        abDecreasing(0) = False
        abDecreasing(1) = False

        ' Display and parameter counts are passed as array lengths, so adding a line or a
        ' parameter means extending each of its parallel arrays.
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)

        InitializeDescription("Market Timing System", "MTS", sDescr)

        InitializeDisplaySettings(asDisplayNames.Length, asDisplayNames, aclrLineColors, aenuLineStyles, _
                                  anLineWidths)

        InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afMaxParmVals)

        InitializeParameterDisplaySettings(afSysParamValue, afSysParamStep)

        InitializeOptimization(afSysParamPrecision, afSysParamStep, afSysParamIncrement, abDecreasing)
    End Sub

    ''' <summary>
    ''' The market timing indicator starts at record 28 and its band needs Periods values of it;
    ''' keep in step with the first signal record in RunSignals.
    ''' </summary>
    Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' For afMaxParm(0) = 100 this returns 28 + 100 - 1 = 127 records.
        Return 28 + CInt(afMaxParm(0)) - 1
    End Function

    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Periods is tested before Bandwidth, so when both are out of range only the Periods
        ' message is reported; sErrorDescription is left untouched when both are valid.
        If (ParameterValue(0) >= 1.0# And ParameterValue(1) >= 0.0#) Then
            Return True
        Else
            If (ParameterValue(0) < 1.0#) Then
                sErrorDescription = "Periods cannot be less than one."
            Else
                sErrorDescription = "Bandwidth cannot be less than zero."
            End If
            Return False
        End If
    End Function

    Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(oDP, lStartRec, lEndRec, oSignals, oIndicators, Nothing, False)
    End Sub

    Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(oDP, 0, (oDP.NumRec - 1), oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim nPeriods As Integer
        Dim fBandwidth As Single
        Dim afMA() As Single
        Dim afSD() As Single
        Dim afUB() As Single
        Dim afLB() As Single
        Dim afEntFlt() As Single
        Dim bTrash As Boolean
        Dim lRec As Integer
        Dim lEnd As Integer
        Dim oMTI As CMarketIndicator
        Dim lStart As Integer
        Dim afLower() As Single
        Dim afUpper() As Single

        'Assign parameter values to local variables
        nPeriods = CInt(ParameterValue(0))
        ' CInt rounds to the nearest integer with ties to even, so a Periods value of 2.5 becomes
        ' 2.
        fBandwidth = ParameterValue(1)

        'Check for invalid start and end record values 
        If nEndRec < nStartRec Then Exit Sub

        'Check for valid entry filters
        oMTI = New CMarketIndicator
        ' Only afEntFlt is kept from this call; if the market timing data cannot be obtained, the
        ' routine returns without adding signals or plotting.
        If Not oMTI.GetEntryFilterData(oDP, oIndicators, afEntFlt, afEntFlt, bTrash) Then Exit Sub
        oMTI = Nothing

        'Allocate memory for internal indicator arrays
        ReDim afMA(nEndRec)
        ReDim afUB(nEndRec)
        ReDim afLB(nEndRec)
        ReDim afSD(nEndRec)
        ReDim afUpper(nEndRec)
        ReDim afLower(nEndRec)

        'Calculate internal indicators
        If Not oIndicators.indSimpleMovAvg(nStartRec, nEndRec + 1, afEntFlt, nPeriods, afMA) Then Exit Sub
        If Not oIndicators.indStdDev(nStartRec, nEndRec + 1, afEntFlt, nPeriods, afSD) Then Exit Sub

        'Loop through each record calculating system signals
        lStart = Math.Max(nStartRec, 28 + nPeriods - 1)
        lEnd = nEndRec
        For lRec = lStart To lEnd
            ' Example: a moving average of 50, standard deviation of 4 and Bandwidth of 1.5 give
            ' an upper band of 56 and a lower band of 44.
            afUB(lRec) = afMA(lRec) + (afSD(lRec) * fBandwidth)
            afLB(lRec) = afMA(lRec) - (afSD(lRec) * fBandwidth)
            ' A short needs the previous value above the current upper band and the current value
            ' below the previous one, e.g. 58 then 55 against a band of 56; the ElseIf means a
            ' record gets at most one signal.
            If afEntFlt(lRec - 1) > afUB(lRec) And afEntFlt(lRec) < afEntFlt(lRec - 1) Then
                'Fire Sell Signal
                oSignals.AddSignal(enuSignals.enuSignalsShort, lRec)
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afEntFlt(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
            ElseIf afEntFlt(lRec - 1) < afLB(lRec) And afEntFlt(lRec) > afEntFlt(lRec - 1) Then
                'Fire Buy Signal
                oSignals.AddSignal(enuSignals.enuSignalsLong, lRec)
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afEntFlt(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
            End If
        Next lRec

        'If plotting then send results to plot object
        If bPlot Then
            ' The scale arrays get 0 and 100 for every plotted record and are handed to
            ' PlotFullScaleAuto; the same arrays are then passed to every line and to the signal
            ' plot.
            For lRec = nStartRec To nEndRec
                afUpper(lRec) = 0
                afLower(lRec) = 100
            Next

            oPlot.PlotFullScaleAuto(afUpper, afLower)
            ' Lines are drawn indicator first, then the upper band, lower band and moving average,
            ' each with the color, style and width stored in its display slot.
            oPlot.PlotFullIndicator(nStartRec, nEndRec, afEntFlt, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afUpper, afLower)
            oPlot.PlotFullIndicator(nStartRec, nEndRec, afUB, ArrLineColor(2), ArrLineStyle(2), ArrLineWidth(2), afUpper, afLower)
            oPlot.PlotFullIndicator(nStartRec, nEndRec, afLB, ArrLineColor(3), ArrLineStyle(3), ArrLineWidth(3), afUpper, afLower)
            oPlot.PlotFullIndicator(nStartRec, nEndRec, afMA, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), afUpper, afLower)
            oPlot.PlotFullSignals(oSignals, afUpper, afLower)
        End If

    End Sub

End Class
