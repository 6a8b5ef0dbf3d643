Imports EldeLin
Imports EldeLin.enuSIGPriceIndicatorSubType
Imports EldeLin.enuSIGPriceIndicatorSlaveType
Imports EldeLin.enuSIGPriceIndicatorCrossType
Imports EldeLin.AppEnums

''' <summary>
''' Crossover of two exponential moving averages of closing prices, with lookbacks from parameters 0
''' and 1. Markers and lines go in the price zone.
''' </summary>
Public Class CSystemMV2C
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        InitializeDescription("Two EMA Crossover", "MV2C", "Crossover of two exponential moving averages of the close")
        InitializeDisplaySettings(2, New String() {"EMA 1", "EMA 2"})
        InitializeParameters(2, New String() {"Periods 1", "Periods 2"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {10, 30})
    End Sub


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

            ' The larger of the two lookbacks sets the warmup; on a tie, parameter 0 is used. The
            ' value is rounded to an Integer, and a handled failure returns 0.
            If afMaxParm(0) >= afMaxParm(1) Then

                lPeriodLength = afMaxParm(0)

            Else

                lPeriodLength = afMaxParm(1)

            End If
        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

        Return lPeriodLength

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

            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch oException When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(oException, Err.Number, Err.Description, oException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub
    ''' ************************************************************************************
    ''' <summary>
    ''' Runs MA Crossover Strategy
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

        Dim lInterval As Integer
        Dim lLookBack1 As Integer ' Length of lookback period
        Dim lLookBack2 As Integer
        Dim iTempLB As Integer ' Temporary lookback variable
        Dim afTemp1() As Single ' First temp buffer
        Dim afTemp2() As Single ' Second temp buffer
        Dim lIndex As Integer
        Dim lLoop As Integer

        ' Both lookbacks are rounded to whole numbers. Below, both must be at least 1, and the
        ' range must be non-empty and start at or after record 0. Unlike the MFI systems, no more
        ' records than the lookback are required.
        lLookBack1 = mafParamValue(0)
        lLookBack2 = mafParamValue(1)
        lInterval = lEndRec - lStartRec + 1

        ' Can we process the system?
        If Not (lInterval <= 0 Or lLookBack1 < 1 Or lLookBack2 < 1) AndAlso lEndRec >= 0 AndAlso lStartRec >= 0 AndAlso lStartRec <= lEndRec Then
            ' Create first indicator
            If oIndicators.indExpMovAvg(lStartRec, lInterval, oDP.ArrClose, lLookBack1, afTemp1) Then
                ' Create second indicator
                If oIndicators.indExpMovAvg(lStartRec, lInterval, oDP.ArrClose, lLookBack2, afTemp2) Then
                    ' Create Signals
                    Dim iLast1 As Single
                    ' Both start at 0, so the first bar tested never signals: 0 is neither below
                    ' nor above 0.
                    Dim iLast2 As Single
                    ' Signals start once the longer average has a full lookback. Lookbacks of 10
                    ' and 30 from record 0 start at record 29.
                    If lLookBack1 > lLookBack2 Then iTempLB = lLookBack1 Else iTempLB = lLookBack2
                    For lLoop = lStartRec + iTempLB - 1 To lEndRec

                        ' An up signal needs the first average strictly below the second on the
                        ' last unequal bar and strictly above it now. Its marker goes at the first
                        ' average's value; a down marker goes at the second's.
                        If iLast1 < iLast2 AndAlso afTemp1(lLoop) > afTemp2(lLoop) Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lLoop, afTemp1(lLoop), enuPCDChartZone.enuChartZonePricePlot)
                        ElseIf iLast1 > iLast2 AndAlso afTemp1(lLoop) < afTemp2(lLoop) Then
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lLoop, afTemp2(lLoop), enuPCDChartZone.enuChartZonePricePlot)
                        End If
                        ' Bars where the averages are equal leave the last values unchanged, so a
                        ' cross through equality still signals. Below, equal, then above gives an
                        ' up signal on the third bar; below, equal, below gives none.
                        If Not afTemp1(lLoop) = afTemp2(lLoop) Then iLast1 = afTemp1(lLoop) : iLast2 = afTemp2(lLoop)
                    Next lLoop

                    ' Plot system
                    If bPlot = 0 Then


                    Else
                        ' Each average starts at its own offset because the lookbacks can differ.
                        lIndex = GetStartIndex(afTemp1)

                        oPlot.PlotPriceIndicator(lStartRec + lIndex, lEndRec, afTemp1, manLineColor(0), manLineStyle(0), manLineWidth(0))
                        lIndex = GetStartIndex(afTemp2)
                        oPlot.PlotPriceIndicator(lStartRec + lIndex, lEndRec, afTemp2, manLineColor(1), manLineStyle(1), manLineWidth(1))

                    End If

                End If

            End If

        End If

    End Sub


End Class
