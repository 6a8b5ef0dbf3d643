' Computes Bollinger bands on closing prices and turns re-entries into the bands into trade
' signals. A short is signalled when the previous close was at or above the upper band and the
' current close falls below it. A long is signalled when the previous close was at or below the
' lower band and the current close rises above it. CreateSignals runs RunPTBOL over a requested
' range without drawing. CreatePlot runs it over every record and also draws the bands, scales the
' chart to them and draws the signals.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CSystemBOLOnClose
    Inherits CSystemBase

    ''' <summary>
    ''' The two parameter columns are the band period and the band width; the arrays below are
    ''' parallel to them.
    ''' </summary>
    Public Sub New()

        ' Indicator Display
        Dim asPlotTitle() As String = New String() {"Upper Band", "Lower Band"}
        Dim alPlotColor() As Color = New Color() {Color.Beige, Color.Beige}
        Dim aenLineStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim alLineWidth() As Int16 = New Int16() {1, 1}

        'Parameters
        Dim asParamName() As String = New String() {"Periods", "Bandwidth"}
        Dim aenParamType() As enuParamType = New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}

        'Optimization
        Dim afOptimStep() As Single = New Single() {1, 0}
        Dim afOptimStop() As Single = New Single() {250, 10}
        Dim afOptimStart() As Single = New Single() {10, 2}
        Dim abOptimIncrementBy() As Boolean = New Boolean() {False, False}

        Dim afParamMax() As Single = New Single() {1, 0}
        Dim afParamMin() As Single = New Single() {250, 10}
        Dim afParamStart() As Single = New Single() {14, 2}

        MyBase.InitializeSystem(EldeLin.enuSystemClass.enuSystemClassMovingAverage)
        MyBase.InitializeDescription("Bollinger Bands on Close", "BOLC", "Bollinger Bands on Close")

        ' Descriptions of signal lines
        MyBase.InitializeDisplaySettings(asPlotTitle.Length, asPlotTitle, alPlotColor, aenLineStyle, alLineWidth)

        ' Parameter settings
        MyBase.InitializeParameters(asParamName.Length, asParamName, aenParamType, afParamStart)

        ' Display settings
        MyBase.InitializeParameterDisplaySettings(afParamMax, afParamMin)

        ' Optimization settings
        MyBase.InitializeOptimization(afOptimStep, afOptimStop, afOptimStart, abOptimIncrementBy)

    End Sub

    ' Purpose:   Indicate the warmup period for this system
    '            Not really needed since we already overwrote CreateSignals and CreatePlot
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warmup equals the band period, matching the first bar RunPTBOL tests when the range
        ' starts at record 0.
        Return CType(ParameterValue(PTBOL_BANDS_PERIOD), Integer)
    End Function

    ''' <summary>
    ''' Indexes into the parameter list, in the same order as asParamName.
    ''' </summary>
    Private Const PTBOL_BANDS_PERIOD As Integer = 0
    Private Const PTBOL_BANDWIDTH As Integer = 1

    ' Purpose:   Generates Signals Array
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        RunPTBOL(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    ' Purpose:   Generates Plot and Signals Array
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        RunPTBOL(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    ' Purpose:   Calculates PTBOL
    ' Notes:     Generates Signals Array and (if bPlot is true) Plot
    Private Sub RunPTBOL(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        ' The bandwidth parameter is passed to indBollingerBands as the band distance.
        Dim fDistance As Single     'trailing distance in std dev multiples
        Dim nLookbackPeriod As Integer 'look back period for computing average and st. dev.
        Dim nCount As Integer
        Dim afUpperBand() As Single
        Dim afLowerBand() As Single
        Dim afHighs() As Single
        Dim afLows() As Single
        Dim afClose() As Single
        Dim fMovAvg() As Single
        Dim afStdDev() As Single
        Dim nPlotCount As Integer

        nLookbackPeriod = CType(ParameterValue(PTBOL_BANDS_PERIOD), Integer)
        fDistance = ParameterValue(PTBOL_BANDWIDTH)

        nPlotCount = nEndRec - nStartRec + 1
        ' Empty, negative or reversed ranges produce neither signals nor a plot.
        If nPlotCount <= 0 Then Exit Sub
        If nEndRec < 0 Then Exit Sub
        If nStartRec < 0 Then Exit Sub
        If nStartRec > nEndRec Then Exit Sub

        afHighs = oDP.ArrHigh
        afLows = oDP.ArrLow
        afClose = oDP.ArrClose()

        'Compute BOLINGER BANDS
        If Not oIndicators.indBollingerBands(nStartRec, nEndRec - nStartRec + 1, afClose, nLookbackPeriod, fDistance, afUpperBand, fMovAvg, afStdDev, afLowerBand) Then Exit Sub

        'Plot Bollinger Bands
        If bPlot Then
            ' Both band lines are drawn with the lower and upper bands given as the value range.
            oPlot.PlotFullIndicator(nStartRec, nEndRec, afUpperBand, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                    (afLowerBand), (afUpperBand))
            oPlot.PlotFullIndicator(nStartRec, nEndRec, afLowerBand, manLineColor(1), manLineStyle(1), manLineWidth(1), _
                                    (afLowerBand), (afUpperBand))
        End If

        ' Starts at the second bar with bands because each test reads the previous bar.
        nCount = nStartRec + nLookbackPeriod
        ' The close and band arrays are read at the same absolute bar indexes. With a period of 14
        ' and a start of 0, the first bar tested is 14, compared against bar 13.
        For nCount = nCount To nEndRec
            If (afClose(nCount - 1) >= afUpperBand(nCount - 1)) AndAlso (afClose(nCount) < afUpperBand(nCount)) Then
                ' Each signal is added twice: once at the bar's high (or low for a long) in the
                ' price plot zone, and once at the band value with no chart zone.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, nCount, afHighs(nCount), enuPCDChartZone.enuChartZonePricePlot)
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, nCount, afUpperBand(nCount), enuPCDChartZone.enuChartZoneNone)
            ElseIf (afClose(nCount - 1) <= afLowerBand(nCount - 1)) AndAlso (afClose(nCount) > afLowerBand(nCount)) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, nCount, afLows(nCount), enuPCDChartZone.enuChartZonePricePlot)
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, nCount, afLowerBand(nCount), enuPCDChartZone.enuChartZoneNone)
            End If
        Next nCount

        If bPlot Then
            ' Scaling and signal drawing happen only after the loop, so every signal found in the
            ' range is drawn.
            oPlot.PlotFullScaleAuto((afLowerBand), (afUpperBand))
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), (afLowerBand), (afUpperBand))
        End If

    End Sub

End Class
