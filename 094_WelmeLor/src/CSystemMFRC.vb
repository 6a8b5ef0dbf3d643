Imports EldeLin
Imports EldeLin.enuSIGPriceIndicatorSubType
Imports EldeLin.AppEnums

''' <summary>
''' Based on box cross concept
''' </summary>
''' <remarks>
''' Simply signals when indicator crosses above/below a predefined high/low indicator value.
''' </remarks>
Public Class CSystemMFRC
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("MFI Box Cross", "MFRC", "Money Flow Index crossing a low and a high level")
        InitializeDisplaySettings(1, New String() {"MFI"})
        InitializeParameters(3, New String() {"Periods", "Up Cross Level", "Down Cross Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 20, 80})
    End Sub

    ''' <summary>
    ''' Only the middle scale line uses this; the signal levels come from parameters 1 and 2.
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
            ' The MFI period alone sets the warmup, rounded from Single to Integer. A handled
            ' failure leaves the result at 0.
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

            ' Signals only: oPlot is Nothing and bPlot is False.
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

            ' The plot path covers every record from 0 to NumRec - 1 and adds signals as well as
            ' drawing.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Runs Money Flow Index box crossover strategy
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
        Dim lPeriodRSI As Integer ' MFI Period
        Dim lCenter As Integer ' Center
        Dim lOffset As Integer ' Offset
        Dim alScaleLines(5) As Single ' Array of scale lines
        Dim asScaleLabels(5) As String ' Array of scale labels

        Dim lInterval As Integer ' Length between start/end rec

        ' With lEndRec at least lStartRec, lInterval below is at least 1.
        If lEndRec >= lStartRec Then


            lPeriodRSI = mafParamValue(0)
            ' Both levels are rounded to whole numbers when stored in Integers, so 20.4 becomes
            ' 20. lCenter is the up-cross level and lOffset the down-cross level; they are drawn
            ' as the lower and upper bound lines.
            lCenter = mafParamValue(1)
            lOffset = mafParamValue(2)
            ' Nothing is produced unless there are more records than the period, e.g. at least 15
            ' for a period of 14.
            lInterval = lEndRec - lStartRec + 1

            'Can we process the system?
            If lInterval <= 0 Or lPeriodRSI < 1 Or lInterval <= lPeriodRSI Then Exit Sub
            'Create indicator and signal
            If oIndicators.indMoneyFlowIndex(lStartRec, lInterval, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, lPeriodRSI, afMFData) Then
                Dim lRec As Integer
                ' Buffer values are indexed by absolute record, and each level is tested in its
                ' own If. A bar whose previous value is below lCenter and whose current value is
                ' at or above it adds an up signal. A bar falling from above lOffset to at or
                ' below it adds a down signal. Markers sit 5 units outside the line they crossed:
                ' with lCenter 20 and lOffset 80 they are drawn at 15 and 85.
                For lRec = lStartRec + lPeriodRSI To lEndRec
                    ' Check for New Up Cross
                    If afMFData(lRec - 1) < lCenter AndAlso afMFData(lRec) >= lCenter Then
                        'Add new up cross signal
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, (lCenter - 5), enuPCDChartZone.enuChartZoneSystemPlot)
                    End If

                    ' New Down Cross
                    If afMFData(lRec - 1) > lOffset AndAlso afMFData(lRec) <= lOffset Then
                        'Add new down cross signal
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, (lOffset + 5), enuPCDChartZone.enuChartZoneSystemPlot)
                    End If
                Next lRec
                ' Plot the system (overlay)
                If bPlot = 0 Then

                Else

                    ' Create Data Set
                    Dim aModuleData(lEndRec) As Single ' Dataset of module data
                    ' Sized lEndRec + 1 for absolute record indexing. Tick values are set only
                    ' from lStartRec on.
                    Dim aMajTickVals(lEndRec) As Single  'Dataset of module data

                    For lRec = lStartRec To lEndRec
                        aMajTickVals(lRec) = 100
                    Next
                    ' Layer 1 - Create ScaleLines (Bottom Layer only)
                    alScaleLines(0) = lCenter                     ' Lower bound
                    ' The Integer converts to label text such as "20".
                    asScaleLabels(0) = lCenter                    ' Lower bound label
                    alScaleLines(1) = MFI_MIDPOINT
                    asScaleLabels(1) = MFI_MIDPOINT             ' MCL label
                    alScaleLines(2) = lOffset               ' Upper bound
                    asScaleLabels(2) = lOffset              ' Upper bound label
                    alScaleLines(3) = 0
                    asScaleLabels(3) = "0"
                    alScaleLines(4) = 100
                    asScaleLabels(4) = "100"
                    ' Offset from lStartRec to the first drawn indicator record.
                    lRec = GetStartIndex(afMFData)                  ' Set start rec to first non "-1" value
                    ' Five lines: the two parameter levels, the midpoint, 0 and 100. The sixth
                    ' slot is left unused.
                    oPlot.PlotFullScaleCustom(5, alScaleLines, asScaleLabels, aModuleData, aMajTickVals, False, oPlot.Palette(enuPCDPalette.enuPalScale))

                    ' Layer 2 - Plot Indicator Full-scale custom
                    oPlot.PlotFullIndicator(lStartRec + lRec, lEndRec, afMFData, manLineColor(0), manLineStyle(0), manLineWidth(0), aModuleData, aMajTickVals)

                    ' Layer 1a-(optional) - Add Signals (Bottom Layer Only)
                    oPlot.PlotFullSignals(oSignals, aModuleData, aMajTickVals)

                End If
            End If

        End If

    End Sub
End Class
