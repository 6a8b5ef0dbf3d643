Imports EldeLin
Imports EldeLin.AppEnums

''' <summary>
''' Momentum peak system. After momentum crosses its 100 center line, it signals on the first turn
''' back toward the line: a buy on an upturn below 100 and a sell on a downturn above 100.
''' </summary>
Public Class CSystemMOMP
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Momentum Peak", "MOMP", "Momentum turning back toward 100")
        InitializeDisplaySettings(1, New String() {"Momentum"})
        InitializeParameters(1, New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger}, _
            New Single() {10})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sText As String
            Dim oException As Exception
            Dim sNativeStack As String = String.Empty

            Try
                ' Fixed text; no parameter changes it.
                sText = "a Momentum Peak"
            Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
            End Try

            Return sText
        End Get
    End Property

    ''' ************************************************************************************
    ''' <summary>
    ''' Determines the data period required for continuous indicator values
    ''' </summary>
    ''' <param name="afMaxParm">Array of maximum system parameter values</param>
    ''' <returns>Required data period for continuous indicator values</returns>
    ''' <remarks>This period should be equal to the largest lookback value used to determine an 
    ''' indicator value.</remarks>
    ''' ************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim lPeriodLength As Integer
        Dim oException As Exception
        Dim sNativeStack As String = String.Empty

        Try
            ' Warmup equals the momentum period, rounded to an Integer. A handled failure returns
            ' 0.
            lPeriodLength = afMaxParm(0)
        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

        WarmupPeriod = lPeriodLength
    End Function
    ''' ************************************************************************************
    ''' <summary>
    ''' Creates a system
    ''' </summary>
    ''' <param name="lStartRec">Start of range to create signals</param>
    ''' <param name="lEndRec">End of range to create signals</param>
    ''' <param name="oDP">Reference to the data ports</param>
    ''' <param name="oSignals">Reference to the signal library</param>
    ''' <param name="oIndicators">Reference to the indicator library</param>
    ''' ************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim oException As Exception
        Dim sNativeStack As String = String.Empty

        Try

            Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Creates a plot of system indicators
    ''' </summary>
    ''' <param name="oDP">Reference to the data ports</param>
    ''' <param name="oSignals">Reference to the signal library</param>
    ''' <param name="oIndicators">Reference to the indicator library</param>
    ''' <param name="oPlot">Reference to the plot library</param>
    ''' ************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim oException As Exception
        Dim sNativeStack As String = String.Empty

        Try

            ' The plot path recomputes momentum and signals over records 0 to NumRec - 1.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Creates Momentum Peak System
    ''' </summary>
    ''' <param name="lStartRec">Record to begin processing signals</param>
    ''' <param name="lEndRec">Record to end processing signals</param>
    ''' <param name="oDP">Reference to the data ports</param>
    ''' <param name="oSignals">Reference to the signal library</param>
    ''' <param name="oIndicators">Reference to the indicator library</param>
    ''' <param name="oPlot">Reference to the plot library</param>
    ''' <param name="bPlot">Value that indicates whether to only create signals or prepare 
    ''' for a plot</param>
    ''' ************************************************************************************
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim afROCData() As Single ' Indicator buffer
        Dim lROCPeriod As Integer ' Momentum Period

        'Local variables - Plot output
        Dim lIndex As Integer ' Start index
        Dim alScaleLines(2) As Single ' Array of scale lines
        Dim asScaleLabels(2) As String ' Array of scale labels
        Dim lInterval As Integer ' Length between start/end rec

        lROCPeriod = mafParamValue(0)
        ' Inclusive count. The check below needs more records than the period. Signals start at
        ' lStartRec + period, the first record with a full lookback; start 0 with period 10 begins
        ' at record 10.
        lInterval = lEndRec - lStartRec + 1

        'Can we process the system?
        If lInterval <= 0 Or lROCPeriod < 1 Or lInterval <= lROCPeriod Then Exit Sub
        'Create indicator
        If oIndicators.indMomentum(lStartRec, lInterval, oDP.ArrClose, lROCPeriod, afROCData) Then
            ' Generate signals
            GenerateSignalsMOMP(lStartRec + lROCPeriod, lEndRec, afROCData, oSignals)

            ' Plot system
            If bPlot = 0 Then

            Else
                ' Offset from lStartRec to the first drawn value. The minimum fence skips those
                ' leading records, while the maximum fence scans the full range. For example,
                ' lStartRec 0, offset 10 and 200 records give a minimum over records 10 to 199.
                lIndex = GetStartIndex(afROCData)
                ' Set min rec to first non "-1" value
                Dim afMin As Single = oIndicators.indMin(lStartRec + lIndex, lInterval - lIndex, afROCData)
                ' Create Minimum Fence
                Dim afMax As Single = oIndicators.indMax(lStartRec, lInterval, afROCData)
                ' Create Maximum Fence
                ' Layer 1 - Create ScaleLines (Bottom Layer only)
                alScaleLines(0) = afMin                 ' Lower bound
                ' Fence values vary with the data, so they carry no label.
                asScaleLabels(0) = ""                  ' Lower bound label
                ' The center line sits at 100 because GenerateSignalsMOMP treats 100 as the
                ' dividing level.
                alScaleLines(1) = 100               ' Center line
                asScaleLabels(1) = 100                 ' MCL label
                alScaleLines(2) = afMax              ' Upper bound
                asScaleLabels(2) = ""                ' Upper bound label
                oPlot.PlotFullScaleCustom(3, alScaleLines, asScaleLabels, afROCData, afROCData, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                ' Layer 2 - Plot Indicator Full-scale custom
                oPlot.PlotFullIndicator(lStartRec + lIndex, lEndRec, afROCData, manLineColor(0), manLineStyle(0), manLineWidth(0), afROCData, afROCData)

                ' Layer 1a-(optional) - Add Signals
                oPlot.PlotFullSignals(oSignals, afROCData, afROCData)
            End If

        End If

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Generates signals for Momentum Peak System
    ''' </summary>
    ''' <param name="lStartRec">Start of range to create signals</param>
    ''' <param name="lEndRec">End of range to create signals</param>
    ''' <param name="afDest">Indicator data on which to create the signals</param>
    ''' <param name="oSignals">Reference to the signal library</param>
    ''' ************************************************************************************
    Private Shared Sub GenerateSignalsMOMP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afDest() As Single, ByVal oSignals As CSignalsBase)
        ' blNoFirstSignalYet blocks signals until the first strict cross of 100. A cross down arms
        ' blPeakTopSig, which allows a buy on the next upturn below 100. A buy arms blPeakBotSig,
        ' which allows a sell on the next downturn above 100, and a sell re-arms the buy. iHoldDir
        ' records the last event: 1 after a buy, 2 after a sell, 0 after a reset.
        Dim afPrevVal As Single
        Dim lRec As Integer
        Dim iHoldDir As Integer
        Dim blPeakTopSig As Boolean
        Dim blPeakBotSig As Boolean
        Dim blNoFirstSignalYet As Boolean

        ' All flags start clear, so neither signal can fire until a cross of 100 clears
        ' blNoFirstSignalYet. The first record only seeds the previous value, and tests begin at
        ' lStartRec + 1.
        blNoFirstSignalYet = True
        blPeakTopSig = False
        blPeakBotSig = False
        lRec = lStartRec
        afPrevVal = afDest(lRec)

        For lRec = lStartRec + 1 To lEndRec
            ' Buy signal condition is met
            If blNoFirstSignalYet = 0 AndAlso afDest(lRec) > afPrevVal AndAlso afPrevVal < 100 AndAlso blPeakTopSig <> 0 Then
                ' Adds New Up Crossover signal
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
                ' Markers are placed at the momentum value of the signal bar.
                iHoldDir = 1
                blPeakTopSig = False
                blPeakBotSig = True

                ' Sell signal condition is met
            ElseIf blNoFirstSignalYet = 0 AndAlso afDest(lRec) < afPrevVal AndAlso afPrevVal > 100 AndAlso blPeakBotSig <> 0 Then
                ' Adds New Down Crossover signal
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
                iHoldDir = 2
                blPeakTopSig = True
                blPeakBotSig = False

                ' Reset holding conditions (center line cross)
            ElseIf afPrevVal > 100 AndAlso afDest(lRec) < 100 Then
                ' The signal branches are tested first. A down cross that is also a downturn from
                ' above 100 therefore becomes a sell whenever blPeakBotSig is set, and this reset
                ' runs only otherwise. Crosses are strict on both sides, so 102, 100, 98 never
                ' counts as a cross: no single step goes from above 100 to below it.
                If iHoldDir = 1 OrElse blNoFirstSignalYet <> 0 Then
                    iHoldDir = 0
                    blPeakTopSig = True
                    blNoFirstSignalYet = False
                End If

                ' Reset holding conditions (center line cross)
            ElseIf afPrevVal < 100 AndAlso afDest(lRec) > 100 Then
                ' An up cross only re-arms after a sell, or when no cross has happened yet.
                If iHoldDir = 2 OrElse blNoFirstSignalYet <> 0 Then
                    iHoldDir = 0
                    blPeakBotSig = True
                    blNoFirstSignalYet = False
                End If
            End If
            ' Updated after every branch, so each test compares with the bar just before.
            afPrevVal = afDest(lRec)
        Next lRec

    End Sub

End Class
