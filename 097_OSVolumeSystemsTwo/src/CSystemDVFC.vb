' Builds a crossover trading system from two Volume Flow Oscillator series that share raw periods
' but use different smoothing periods. The constructor hands display, parameter and optimization
' arrays to the CSystemBase initializers. CreateSignals and CreatePlot both go through RunSignals,
' and the two paths differ only in whether it draws. RunSignals computes both series with one
' indicator object, changing its second setting between the two calls. It then passes the short
' series first and the long series second to CrossoverSignals, starting after the warmup bars.
Imports System.Drawing
Imports EldeLin

Public Class CSystemDVFC
    Inherits CSystemBase

    Public Sub New()

        Dim sDESC As String = "Dual Volume Flow Crossover fires signals when a short-periodVolume FLow Oscillator crosses a long-period Volume Flow Oscillator."

        'Display settings
        Dim manLineColor As Color() = {Color.Green, Color.Orange}
        ' Index 0 of these display arrays styles the short series and index 1 styles the long one,
        ' and RunSignals reads them by those indexes.
        Dim manLineNames As String() = {"Short-period VFO", "Long-Period VFO"}
        Dim manLineStyle As enuLineStyle() = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}

        'Parameter settings
        Dim sParamNames As String() = {"Raw VFO Periods", "1st Moving Avg. Periods", "2nd Moving Avg. Periods"}
        ' Parameter 0 is the oscillator's first setting for both series. Parameter 1 is its second
        ' setting for the short series and parameter 2 for the long one, so the defaults smooth
        ' the short series over 10 bars and the long over 20.
        Dim alParamTypes As enuParamType() = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod}
        Dim afParamDefaultValues As Single() = {20, 10, 20}    'Periods

        'Optimization settings
        Dim afOptStepValues As Single() = {1, 1, 2}
        Dim afOptStartValues As Single() = {250, 250, 250}
        Dim afOptStoppValues As Single() = {10, 10, 10}
        Dim abOptRunFlags As Boolean() = {False, False, False}
        Dim afOptMaxStepValues As Single() = {1, 1, 2}
        Dim afOptMaxStartValues As Single() = {250, 250, 250}

        Call InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)

        Call InitializeDescription("Dual Volume Flow - Crossover", "DVF-C", sDESC)

        Call InitializeDisplaySettings(manLineNames.Length, manLineNames, manLineColor, manLineStyle, Nothing)

        Call InitializeParameters(sParamNames.Length, sParamNames, alParamTypes, afParamDefaultValues)

        Call InitializeOptimization(afOptStepValues, afOptStartValues, afOptStoppValues, abOptRunFlags)


    End Sub

    ''' <summary>
    ''' Returns the largest of the three periods, 20 with the defaults, and RunSignals uses this
    ''' same maximum minus one as its bar offset.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer

        Return Math.Max(ParameterValue(2), Math.Max(ParameterValue(0), ParameterValue(1)))


    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, oPlot:=Nothing, bPlot:=False)

    End Sub


    ''' <summary>
    ''' Runs over every record, 0 to NumRec - 1, with drawing turned on.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot:=oPlot, bPlot:=True)


    End Sub

    'Purpose: Runs signals for either Plot or SIgnals.
    'Assumes: CNSDP is propertly sized.
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, _
                           oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        Dim afLongVFO(), afShortVFO() As Single


        Dim lValidBars As Integer, lBar As Integer
        Dim oVFO As CIndicatorBase
        Dim afMin As Single(), afMax As Single()


        Dim bTemp As Boolean

        If lEndRec < lStartRec Then Exit Sub

        ' The first smoothing period must be strictly shorter than the second, so equal values
        ' such as 20 and 20 also produce no signals.
        If ParameterValue(1) >= ParameterValue(2) Then Exit Sub

        'Figure out how many warmup bars we need.
        lBar = (Math.Max(ParameterValue(2), Math.Max(ParameterValue(0), ParameterValue(1))) - 1)

        ' lBar is the largest period minus one, which is 19 with defaults 20, 10, 20. A range
        ' therefore needs at least 20 records (lStartRec + 19 <= lEndRec), or the routine exits.
        If lStartRec + lBar > lEndRec Then Exit Sub

        lValidBars = lEndRec - lStartRec + 1


        'Create the first indicator
        oVFO = New CVolumeFlowOscillator
        oVFO.ParameterValue(0) = CInt(ParameterValue(0))
        oVFO.ParameterValue(1) = CInt(ParameterValue(1))

        ' Get VFO data in afShortVFO
        If Not oVFO.GetEntryFilterData(oDP, oIndicators, afShortVFO, afShortVFO, bTemp) _
            Then Exit Sub

        ' The same indicator object is reused, so only its second setting is switched to the long
        ' period. This must come after the first GetEntryFilterData call, or the short series
        ' would be computed with the long period.
        oVFO.ParameterValue(1) = CInt(ParameterValue(2))

        'Get VFO data in afLongVFO
        If Not oVFO.GetEntryFilterData(oDP, oIndicators, afLongVFO, afLongVFO, bTemp) _
            Then Exit Sub


        'CrossoverSignal and generate signals.
        CrossoverSignals(lStartRec + lBar, lEndRec, afShortVFO, afLongVFO, oSignals)

        ' indMinArray and indMaxArray take bounds over both series from lStartRec for lValidBars
        ' records, so both lines and the signals share one scale. The lines themselves start only
        ' at the first warmed-up bar, lStartRec + lBar.
        If bPlot Then
            afMin = oIndicators.indMinArray(lStartRec, lValidBars, afShortVFO, afLongVFO)
            afMax = oIndicators.indMaxArray(lStartRec, lValidBars, afShortVFO, afLongVFO)
            oPlot.PlotFullScaleAuto(afMin, afMax)
            oPlot.PlotFullIndicator(lStartRec + lBar, lEndRec, afShortVFO, ManLineColor(0), ManLineStyle(0), ManLineWidth(0), afMin, afMax)
            oPlot.PlotFullIndicator(lStartRec + lBar, lEndRec, afLongVFO, ManLineColor(1), ManLineStyle(1), ManLineWidth(1), afMin, afMax)
            oPlot.PlotFullSignals(oSignals, afMin, afMax)
        End If

    End Sub

End Class
