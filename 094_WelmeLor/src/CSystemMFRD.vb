Imports EldeLin
Imports EldeLin.enuSIGPriceIndicatorSubType
Imports EldeLin.AppEnums

''' <summary>
''' Money Flow Index divergence system. It finds pivots on the MFI line and hands them, with closing
''' prices, to GenericDivergence, which adds the signals.
''' </summary>
Public Class CSystemMFRD
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("MFI Divergence", "MFRD", "Divergences between the close and the Money Flow Index")
        InitializeDisplaySettings(3, New String() {"MFI", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Periods", "Positive Pivot Lookback", "Negative Pivot Lookback"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 0, 0})
    End Sub
    ''' <summary>
    ''' Used only for the middle scale line.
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
            ' Warmup depends only on the MFI period, rounded from Single to Integer. A handled
            ' failure returns 0.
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

            ' Signals only. aModuleData and aMajTickVals are never allocated on this path and
            ' reach GenericDivergence as Nothing.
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

            ' Plot path over all records, 0 to NumRec - 1.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Creates Money Flow Index Divergence System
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
        Dim lPeriodMFI As Integer ' MFI period
        Dim lPosPivotLookback As Integer ' Positive pivot lookback
        Dim lNegPivotLookback As Integer ' Negative pivot lookback
        Dim alScaleLines(3) As Single ' Array of scale lines
        Dim asScaleLabels(3) As String ' Array of scale labels
        Dim lLoop As Integer
        Dim lInterval As Integer
        Dim alPivotRecs() As Integer
        Dim alPivotData() As Integer
        Dim iPivotThreshold As Single
        Dim aModuleData() As Single ' Dataset of module data
        Dim aMajTickVals() As Single  'Dataset of module data

        If lEndRec >= lStartRec Then


            lPeriodMFI = mafParamValue(0)
            ' The two pivot lookbacks are rounded to whole numbers and only passed on to
            ' GenericDivergence.
            lPosPivotLookback = mafParamValue(1)
            lNegPivotLookback = mafParamValue(2)

            ' Inclusive count. The check below needs more records than the MFI period.
            lInterval = lEndRec - lStartRec + 1

            ' Fixed pivot threshold for indZigZagOld, not a system parameter. The pivot search
            ' below starts at record 0 with a count of lEndRec + 1, so it spans the whole buffer
            ' rather than just lStartRec to lEndRec. The MFI buffer is given for both of its
            ' series inputs.
            iPivotThreshold = 25

            'Can we process the system?
            If lInterval <= 0 Or lPeriodMFI < 1 Or lInterval <= lPeriodMFI Then

            Else
                'Create indicator and signal

                'Create MFI data
                If oIndicators.indMoneyFlowIndex(0, lEndRec + 1, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, lPeriodMFI, afMFData) Then
                    ' Create MFI high-low pivots
                    ' Get pivots for indicator data
                    If oIndicators.indZigZagOld(0, lEndRec + 1, afMFData, afMFData, iPivotThreshold, alPivotRecs, alPivotData) Then
                        ' Plot the system (overlay)
                        If bPlot = 0 Then

                        Else


                            ' Create Data Set
                            ReDim aModuleData(lEndRec)
                            ' Sized lEndRec + 1 for absolute record indexing. Only records from
                            ' lStartRec on get the tick value 100.
                            ReDim aMajTickVals(lEndRec)

                            For lLoop = lStartRec To lEndRec
                                aMajTickVals(lLoop) = 100
                            Next
                        End If

                        ' Create Divergence System
                        GenericDivergence(lStartRec, lEndRec, lPosPivotLookback, lNegPivotLookback, alPivotRecs, alPivotData, oDP.ArrClose, afMFData, bPlot, aModuleData, aMajTickVals, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)
                        ' GenericDivergence is given oSignals and runs before the scale and
                        ' indicator layers. Its signals therefore exist when PlotFullSignals reads
                        ' them below.
                        If bPlot = 0 Then

                        Else

                            ' Layer 1 - Create ScaleLines (Bottom Layer only)
                            alScaleLines(0) = 0                     ' Lower bound
                            asScaleLabels(0) = "0"                  ' Lower bound label
                            alScaleLines(1) = MFI_MIDPOINT
                            asScaleLabels(1) = MFI_MIDPOINT         ' MCL label
                            alScaleLines(2) = 100             ' Upper bound
                            asScaleLabels(2) = "100"            ' Upper bound label

                            ' Offset from lStartRec to the first drawn MFI record.
                            lLoop = GetStartIndex(afMFData)          ' Set start rec to first non "-1" value
                            ' Three lines at 0, 50 and 100; the fourth slot is unused.
                            oPlot.PlotFullScaleCustom(3, alScaleLines, asScaleLabels, aModuleData, aMajTickVals, False, oPlot.Palette(enuPCDPalette.enuPalScale))

                            ' Layer 2 - Plot Indicator Full-scale custom
                            oPlot.PlotFullIndicator(lStartRec + lLoop, lEndRec, afMFData, manLineColor(0), manLineStyle(0), manLineWidth(0), aModuleData, aMajTickVals)

                            ' Layer 1a-(optional) - Add Signals (Bottom Layer Only)
                            oPlot.PlotFullSignals(oSignals, afMFData, afMFData)

                        End If

                    End If

                End If
            End If

        End If



    End Sub
End Class
