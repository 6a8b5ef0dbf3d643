' Defines a trading system that takes the VWAP bands from CVWAPBandsIndicator and compares them
' with a volume-weighted moving average of the close to raise long and short signals. The
' constructor registers seven parameters with the base class, along with their ranges, list
' controls and optimization steps, and seven plotted series. CreateSignals and CreatePlot both
' hand off to RunSignals. RunSignals reads the parameters from mafParamValue by position, so the
' order of asNames fixes the index used for each setting. Only CreatePlot draws, and it always
' covers every record.
Imports System.Drawing
Imports EldeLin
Imports OSUtility

Public Class CSystemVWAPPullBack
    Inherits CSystemBase

    ''' <summary>
    ''' Builds parallel arrays, one entry per series or per parameter, and hands them to the base
    ''' initializers. Every array in a set must keep the same length and order, because position is
    ''' the only link between a name, its type, default, limits and optimization settings.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String
        Dim sDisplayNames() As String
        Dim anColors() As System.Drawing.Color
        Dim anLineStyles() As enuLineStyle
        Dim asLineWidths() As Short

        Dim anDisplay() As Integer
        Dim aanListItemIDs()() As Integer
        Dim aasListData(2)() As String

        Dim aenParamType() As enuParamType
        Dim asNames() As String

        Dim afMin() As Single
        Dim afMax() As Single
        Dim afOptMin() As Single
        Dim afOptMax() As Single
        Dim afOptInc() As Single
        Dim afValue() As Single

        Dim abNoOptimization() As Boolean
        Dim abHideParams() As Boolean

        sDescription = "Uses the VWAP Bands indicator to fire reversal signals at each standard deviation band."

        ' Three groups, matched position by position with aanListItemIDs and aasListData. The list
        ' texts show that groups 0 and 2 serve the Boundary and Method choices.
        anDisplay = {4, 0, 3}
        aanListItemIDs = New Integer()() {New Integer() {1, 2, 3, 4}, New Integer() {0, 0, 0}, New Integer() {1, 2, 3}}

        aasListData(0) = New String(3) {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        aasListData(1) = New String(2) {"", "", ""}
        aasListData(2) = New String(2) {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}

        ' Seven series: index 0 is the VWAP line and indices 1 to 6 are the bands. RunSignals
        ' picks colors, styles and widths by these same indices when plotting.
        sDisplayNames = {"VWAP Indicator", "Low1", "Low2", "Low3", "High1", "High2", "High3"}

        anColors = {Color.Blue, Color.Green, Color.Green, Color.Green, Color.Red, Color.Red, Color.Red}

        anLineStyles = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        asLineWidths = {1, 1, 1, 1, 1, 1, 1}

        InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        InitializeDescription("VWAP PullBack", "VWAP-PB", sDescription)
        InitializeDisplaySettings(sDisplayNames.Length, sDisplayNames, anColors, anLineStyles, Nothing)

        asNames = {"Boundary", "Boundary Periods", "Method", "Periods", "VWMA Periods", "Deviations (Bands)", "Plot Bands"}
        aenParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
        ' Defaults by index: Boundary 1, Boundary Periods 1, Method 1, Periods 100, VWMA Periods
        ' 34, Deviations 1, Plot Bands on (1).
        afValue = {1.0F, 1.0F, 1.0F, 100.0F, 34.0F, 1.0F, 1.0F}
        InitializeParameters(asNames.Length, asNames, aenParamType, afValue)

        afMin = {1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 0.0F, 1.0F}
        afMax = {3.0F, 100.0F, 3.0F, 300.0F, 100.0F, 3.0F, 1.0F}
        afOptMin = {1.0F, 1.0F, 1.0F, 1.0F, 5.0F, 0.0F, 1.0F}
        afOptMax = {3.0F, 100.0F, 3.0F, 300.0F, 100.0F, 3.0F, 1.0F}
        afOptInc = {1.0F, 1.0F, 1.0F, 25.0F, 5.0F, 0.1F, 1.0F}
        ' Periods and VWMA Periods are excluded from optimization even though optimization ranges
        ' are given for them.
        abNoOptimization = {False, False, False, True, True, False, False}
        abHideParams = {False, False, False, False, False, False, False}

        InitializeParameterDisplaySettings(afMin, afMax, abHideParams, anDisplay, aanListItemIDs, aasListData)
        InitializeOptimization(afOptMin, afOptMax, afOptInc, abNoOptimization)
    End Sub

    ''' <summary>
    ''' Returns Periods plus VWMA Periods, the two window lengths that RunSignals passes on; with
    ''' the defaults that is 100 + 34 = 134 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(mafParamValue(3) + mafParamValue(4))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    ''' <summary>
    ''' Runs over every record, 0 to NumRec - 1, and also draws, so signals are rebuilt for the
    ''' whole series here.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    ''' <summary>
    ''' Computes everything for nStartRec..nEndRec. Every array is indexed by absolute record
    ''' number, not by offset from nStartRec.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim afSum() As Single = Nothing, afVolSum() As Single = Nothing, afMult() As Single, afValue() As Single
        Dim afVWAP() As Single = Nothing
        Dim afUpperOuter() As Single = Nothing, afUpperInner() As Single = Nothing, afUpperCenter() As Single = Nothing
        Dim afLowerCenter() As Single = Nothing, afLowerInner() As Single = Nothing, afLowerOuter() As Single = Nothing
        Dim anPoints() As Integer = Nothing

        Dim ePeriodicity As enuPeriodicity
        Dim i As Integer
        Dim bError As Boolean

        ' The Boundary choice is shifted up by one before use as an enuPeriodicity, so the default
        ' Boundary of 1 passes 2.
        ePeriodicity = CInt(mafParamValue(0) + 1)
        ' Passes a record count, so records 10..19 give 10. The band arrays and anPoints start as
        ' Nothing and are indexed below, so a True return must leave them filled. On a False
        ' return the method leaves with no signals and no plot.
        bError = Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, ePeriodicity, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), mafParamValue(5), oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, afLowerOuter, afLowerInner, afLowerCenter, afVWAP, afUpperCenter, afUpperInner, afUpperOuter, anPoints)
        If bError Then
            Return
        End If

        ' Sized to nEndRec + 1 so that slots line up with record numbers; slots before nStartRec
        ' stay zero.
        ReDim afMult(nEndRec)
        For i = nStartRec To nEndRec
            afMult(i) = oDP.Close(i) * oDP.Volume(i)
        Next i

        ' Rolling sums over VWMA Periods bars, one of close*volume and one of volume. AndAlso
        ' skips the second sum when the first fails.
        bError = Not (oIndicators.indSummation(nStartRec, nEndRec, CInt(mafParamValue(4)), afMult, afSum) AndAlso _
                      oIndicators.indSummation(nStartRec, nEndRec, CInt(mafParamValue(4)), oDP.ArrVolume, afVolSum))
        If bError Then
            Return
        End If

        ReDim afValue(nEndRec)
        For i = nStartRec To nEndRec
            ' The ratio of the two sums is the volume-weighted average close: closes 10 and 12
            ' with volumes 100 and 300 give (1000 + 3600) / 400 = 11.5. A zero volume sum would
            ' divide by zero, so such bars get 0 and raise no signal.
            If afVolSum(i) <> 0.0F Then
                afValue(i) = afSum(i) / afVolSum(i)

                ' Long when the average sits below the lower inner band and the bar dipped below
                ' the lower center band or the VWAP yet closed back above it. For example, an
                ' average of 98 under an inner band of 99, with a low of 97 under a center band of
                ' 98.5 and a close of 99 above it. The short test is the mirror image and runs
                ' only when the long test fails, so one bar never gets both.
                If (afValue(i) < afLowerInner(i) AndAlso oDP.Low(i) < afLowerCenter(i) AndAlso oDP.Close(i) > afLowerCenter(i)) Or _
                        (afValue(i) < afLowerInner(i) AndAlso oDP.Low(i) < afVWAP(i) AndAlso oDP.Close(i) > afVWAP(i)) Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                ElseIf (afValue(i) > afUpperInner(i) AndAlso oDP.High(i) > afUpperCenter(i) AndAlso oDP.Close(i) < afUpperCenter(i)) Or _
                        (afValue(i) > afUpperInner(i) AndAlso oDP.High(i) > afVWAP(i) AndAlso oDP.Close(i) < afVWAP(i)) Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                End If
            Else
                afValue(i) = 0.0F
            End If
        Next i

        ' Drawing happens only when called from CreatePlot. The VWAP line always uses display slot
        ' 0. With Plot Bands nonzero, the lower bands go to slots 1 to 3 (center, inner, outer)
        ' and the upper bands to slots 4 to 6.
        If bPlot Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afVWAP, anPoints, manLineColor(0), manLineStyle(0), manLineWidth(0))
            If mafParamValue(6) Then
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afLowerCenter, anPoints, manLineColor(1), manLineStyle(1), manLineWidth(1))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afLowerInner, anPoints, manLineColor(2), manLineStyle(2), manLineWidth(2))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afLowerOuter, anPoints, manLineColor(3), manLineStyle(3), manLineWidth(3))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afUpperCenter, anPoints, manLineColor(4), manLineStyle(4), manLineWidth(4))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afUpperInner, anPoints, manLineColor(5), manLineStyle(5), manLineWidth(5))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afUpperOuter, anPoints, manLineColor(6), manLineStyle(6), manLineWidth(6))
            End If
        End If
    End Sub

End Class
