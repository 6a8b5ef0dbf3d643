Imports EldeLin
Imports EldeLin.enuSIGPriceIndicatorSubType
Imports EldeLin.AppEnums

''' <summary>
''' Signal new up or new down when indicator crosses above/below the midpoint value. 
''' </summary>
''' <remarks>
''' If the indicator value crosses above the midpoint value then the signal type is (1) New Up. If the 
''' indicator value crosses below the midpoint value then the signal type is (2) New Down.
''' </remarks>
Public Class CSystemMFRB
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("MFI Midpoint Cross", "MFRB", "Money Flow Index crossing its midpoint")
        InitializeDisplaySettings(1, New String() {"MFI"})
        InitializeParameters(1, New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger}, _
            New Single() {14})
    End Sub

    ''' <summary>
    ''' Midpoint of the 0 to 100 Money Flow Index range. Crossings of this level are the only
    ''' signals, and it is also drawn as the middle scale line.
    ''' </summary>
    Private Const MFI_MIDPOINT As Single = 50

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
            ' Only the MFI period sets the warmup. Assigning the Single to an Integer rounds to
            ' the nearest whole number, so 13.6 gives 14. If the read throws and the filter
            ' handles it, the result stays 0; otherwise the exception goes on to the caller.
            lPeriodLength = afMaxParm(0)
        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

        WarmupPeriod = lPeriodLength
    End Function
    ''' ************************************************************************************
    ''' <summary>
    ''' Creates the system signals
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

            ' No plot object is passed and bPlot is False, so RunSignals only adds signals and
            ' never touches oPlot.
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

            ' Plotting always recomputes the indicator and its signals over every record, 0 to
            ' NumRec - 1.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Runs Money Flow Index midpoint crossover strategy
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

        Dim afMFData() As Single ' Indicator buffer
        Dim lPeriodMFI As Integer ' MFI Period


        Dim lInterval As Integer ' Length between start/end rec
        Dim alScaleLines(3) As Single ' Array of scale lines
        Dim asScaleLabels(3) As String ' Array of scale labels

        ' Inclusive record count, so records 10 to 19 give 10. The test below needs more records
        ' than the MFI period: a period of 14 needs at least 15 records, or nothing is produced.
        lInterval = lEndRec - lStartRec + 1

        lPeriodMFI = mafParamValue(0)

        'Can we process the system?
        If lInterval <= 0 Or lPeriodMFI < 1 Or lInterval <= lPeriodMFI Then Exit Sub
        'Create indicator and signal
        If oIndicators.indMoneyFlowIndex(lStartRec, lInterval, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, lPeriodMFI, afMFData) Then
            Dim lRec As Integer

            ' afMFData is indexed by absolute record number, and starting at lStartRec + period
            ' keeps lRec - 1 on a full-period value. The previous bar must be strictly on the
            ' other side, while the current bar may land on 50. So 48 then 50 signals up, but a
            ' following move from 50 to 48 signals nothing. Up markers are drawn at 45, just under
            ' the midpoint, and down markers at 55, just over it.
            For lRec = lStartRec + lPeriodMFI To lEndRec
                If afMFData(lRec - 1) < MFI_MIDPOINT AndAlso afMFData(lRec) >= MFI_MIDPOINT Then
                    'Add new up cross signal
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, 45, enuPCDChartZone.enuChartZoneSystemPlot)
                ElseIf afMFData(lRec - 1) > MFI_MIDPOINT AndAlso afMFData(lRec) <= MFI_MIDPOINT Then
                    'Add new down cross signal
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, 55, enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            Next lRec

            ' Plot the system (overlay)
            If bPlot = 0 Then

            Else

                ' Create Data Set
                Dim aModuleData(lEndRec) As Single ' Dataset of module data
                ' Both arrays have lEndRec + 1 slots so they can be indexed by absolute record.
                ' Only slots from lStartRec on get the tick value 100; earlier slots stay 0.
                Dim aMajTickVals(lEndRec) As Single  'Dataset of module data

                For lRec = lStartRec To lEndRec
                    aMajTickVals(lRec) = 100
                Next
                ' Layer 1 - Create ScaleLines (Bottom Layer only)
                alScaleLines(0) = 0                 ' Lower bound
                asScaleLabels(0) = "0"              ' Lower bound label
                alScaleLines(1) = MFI_MIDPOINT
                ' The Single converts to the label text "50".
                asScaleLabels(1) = MFI_MIDPOINT     ' MCL label
                alScaleLines(2) = 100               ' Upper bound
                asScaleLabels(2) = "100"              ' Upper bound label
                ' The result is used as an offset from lStartRec, so leading records without an
                ' indicator value are not drawn.
                lRec = GetStartIndex(afMFData)      ' Set start rec to first non "-1" value
                ' Only the first three of the four slots are used: 0, 50 and 100.
                oPlot.PlotFullScaleCustom(3, alScaleLines, asScaleLabels, aModuleData, aMajTickVals, False, oPlot.Palette(enuPCDPalette.enuPalScale))

                ' Layer 2 - Plot Indicator Full-scale custom
                oPlot.PlotFullIndicator(lStartRec + lRec, lEndRec, afMFData, manLineColor(0), manLineStyle(0), manLineWidth(0), aModuleData, aMajTickVals)

                ' Layer 1a-(optional) - Add Signals (Bottom Layer Only)
                oPlot.PlotFullSignals(oSignals, aModuleData, aMajTickVals)

            End If
        End If

    End Sub
End Class
