' Builds a crossover system on a volume weighted MACD and an exponential trigger average of that
' MACD. RunSignals computes the MACD from the two moving-average periods and smooths it with the
' trigger period. It then passes the MACD first and the trigger line second to CrossoverSignals,
' starting from the first warmed-up bar. CreateSignals and CreatePlot share RunSignals, and the
' plot path also draws both lines and the signals on a common scale.
Imports System.Drawing
Imports EldeLin


Public Class CSystemVMACDC
    Inherits CSystemBase

    Public Sub New()

        Dim sDESC As String = "Volume Weighted Moving Average Convergence/Divergence is formed from the difference " &
            "of two moving averages of different periods (12 and 26, for example).  A separate Moving Average is drawn on " &
            "the VWMACD curve as the trigger line.  The VMACD-C system generates buy and sell " &
            "signals when the trigger Moving Average crosses the VWMACD line."

        'Display settings
        Dim manLineColor As Color() = {Color.Green, Color.DarkGray}
        Dim manLineNames As String() = {"Volume Weighted MACD", "Trigger line"}
        Dim manLineStyle As enuLineStyle() = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}

        'Parameter settings
        Dim sParamNames As String() = {"Trigger Periods", "1st Moving Avg. Periods", "2nd Moving Avg. Periods"}
        ' Parameter 0 is the trigger period for the exponential average, and parameters 1 and 2
        ' become the MACD indicator's settings 0 and 1. The defaults are 9, 12 and 26.
        Dim alParamTypes As enuParamType() = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod}
        Dim afParamDefaultValues As Single() = {9, 12, 26}    'Periods

        'Optimization settings
        Dim afOptStepValues As Single() = {3, 4, 18}
        Dim afOptStartValues As Single() = {15, 20, 34}
        Dim afOptStoppValues As Single() = {3, 4, 4}
        Dim abOptRunFlags As Boolean() = {False, False, False}
        Dim afOptMaxStepValues As Single() = {3, 1, 10}
        Dim afOptMaxStartValues As Single() = {50, 25, 50}

        Call InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)

        Call InitializeDescription("Volume Weighted MACD - Crossover", "VMACD-C", sDESC)

        Call InitializeDisplaySettings(manLineNames.Length, manLineNames, manLineColor, manLineStyle, Nothing)

        Call InitializeParameters(sParamNames.Length, sParamNames, alParamTypes, afParamDefaultValues)

        Call InitializeOptimization(afOptStepValues, afOptStartValues, afOptStoppValues, abOptRunFlags)

    End Sub

    ''' <summary>
    ''' Returns the largest of the three periods, 26 with the defaults.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer

        Return Math.Max(ParameterValue(2), Math.Max(ParameterValue(0), ParameterValue(1)))


    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, oPlot:=Nothing, bPlot:=False)

    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

        ' Runs over every record with drawing turned on.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot:=oPlot, bPlot:=True)

    End Sub

    'Purpose: Runs signals for either Plot or SIgnals.
    'Assumes: CNSDP is propertly sized.
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, _
                           oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        Dim afMovAvg() As Single

        Dim lValidBars As Integer, lBar As Integer
        Dim oVMACD As CIndicatorBase
        Dim afMin As Single(), afMax As Single(), afTemp As Single()
        Dim bTemp As Boolean

        If lEndRec < lStartRec Then Exit Sub

        ' The first moving-average period must be strictly below the second, so reversed or equal
        ' values, such as 26 with 12 or 12 with 12, produce nothing.
        If ParameterValue(1) >= ParameterValue(2) Then Exit Sub

        'Figure out how many warmup bars we need.
        lBar = (Math.Max(ParameterValue(2), Math.Max(ParameterValue(0), ParameterValue(1))) - 1)

        ' lBar is the largest period minus one, which is 25 with defaults 9, 12, 26, so the range
        ' needs at least 26 records.
        If lStartRec + lBar > lEndRec Then Exit Sub

        ' lValidBars, the record count of the range, is the length given to the trigger average
        ' and to the scale arrays.
        lValidBars = lEndRec - lStartRec + 1

        oVMACD = New CVolWeightedMACD

        ' Indexes shift by one here, because system parameters 1 and 2 map to the indicator's
        ' parameters 0 and 1, and parameter 0 is kept for the trigger average.
        oVMACD.ParameterValue(0) = CInt(ParameterValue(1))
        oVMACD.ParameterValue(1) = CInt(ParameterValue(2))

        ' Get VWMACD data in array

        If Not oVMACD.GetEntryFilterData(oDP, oIndicators, afTemp, afTemp, bTemp) _
            Then Exit Sub

        'Create Moving Average and put in afMovAvg
        If Not oIndicators.indExpMovAvg(lStartRec, lValidBars, afTemp, CInt(ParameterValue(0)), afMovAvg) _
            Then Exit Sub

        'CrossoverSignal and generate signals.
        CrossoverSignals(lStartRec + lBar, lEndRec, afTemp, afMovAvg, oSignals)

        ' Min and max are taken over both the trigger and MACD series so the two lines share
        ' bounds. The lines start at lStartRec + lBar, while the scale arrays start at lStartRec.
        If bPlot Then
            afMin = oIndicators.indMinArray(lStartRec, lValidBars, afMovAvg, afTemp)
            afMax = oIndicators.indMaxArray(lStartRec, lValidBars, afMovAvg, afTemp)
            oPlot.PlotFullScaleAuto(afMin, afMax)
            oPlot.PlotFullIndicator(lStartRec + lBar, lEndRec, afTemp, ManLineColor(0), ManLineStyle(0), ManLineWidth(0), afMin, afMax)
            oPlot.PlotFullIndicator(lStartRec + lBar, lEndRec, afMovAvg, ManLineColor(1), ManLineStyle(1), ManLineWidth(1), afMin, afMax)
            oPlot.PlotFullSignals(oSignals, afMin, afMax)
        End If

    End Sub

End Class
