' Builds a breakout system that trades only after the Bollinger bandwidth has been narrow relative
' to an ATR measure. RunSignals configures a CBBBandwidth helper with this system's BB settings
' and takes its bandwidth array. It then reads highest-high and lowest-low channels over Breakout
' Lookback. CreateSignals runs it over the requested range without drawing, while CreatePlot runs
' it over every bar and lets the helper draw the bandwidth line.
Imports System.Drawing
Imports EldeLin

Public Class CSystemClassicSqueeze
    Inherits CSystemBase

    Public Sub New()

        Dim sSource As String = "Squeeze Classic System"

        Dim serChartNames() As String = {"BB Bandwidth"}
        Dim serColors() As Color = {Color.Purple}
        Dim serLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim serLineWidths() As Short = {1}

        ' The parameter order here fixes the ParameterValue indices read in WarmupPeriod and
        ' RunSignals.
        Dim sParamNames() As String = {"BB Periods", "BB Deviations", "ATR Periods", "ATR Lookback", "ATR Multiplier", "Breakout Lookback"}
        Dim nParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim serParmDefaults() As Single = {20, 2.0, 120, 20, 5.0, 20.0}
        Dim serMinParms() As Single = {2.0, 0, 10, 5.0, 0.0, 2.0}
        Dim serMaxParms() As Single = {100.0, 10.0, 250.0, 100.0, 20.0, 100.0}
        Dim serParmSteps() As Single = {2.0, 0, 10.0, 5.0, 0.0, 2.0}
        Dim serOptimizeStarts() As Single = {100.0, 10.0, 250.0, 100.0, 20.0, 100.0}
        Dim serOptimizeEnds() As Single = {10.0, 1.0, 10.0, 10.0, 1.0, 10.0}
        Dim anOptimizeParmSteps() As Boolean = {False, False, False, False, False, False}

        Call MyBase.InitializeSystem(enuSystemClass.enuSystemClassTrend)
        Call MyBase.InitializeDescription("SqueezeClassic", "SQZ-C", sSource)
        Call MyBase.InitializeDisplaySettings(serChartNames.Length, serChartNames, serColors, serLineStyles, serLineWidths)
        Call MyBase.InitializeParameters(sParamNames.Length, sParamNames, nParamTypes, serParmDefaults)
        Call MyBase.InitializeParameterDisplaySettings(serMinParms, serMaxParms)
        Call MyBase.InitializeOptimization(serParmSteps, serOptimizeStarts, serOptimizeEnds, anOptimizeParmSteps)

    End Sub

    ''' <summary>
    ''' Largest lookback among the parameters, with ATR Periods and ATR Lookback counted together.
    ''' With defaults it is max(20, 120 + 20, 20) = 140.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(Math.Max(ParameterValue(0), ParameterValue(2) + ParameterValue(3)), ParameterValue(5))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim oBBBandwidth As New CBBBandwidth
        Dim afBBDif() As Single
        Dim afHiHi() As Single, afLoLo() As Single
        Dim lBar As Integer, afClose() As Single

        ' Copying the two BB parameters and series 0's style, colour and width makes the helper
        ' compute and draw with this system's settings.
        With oBBBandwidth
            .ParameterValue(0) = ParameterValue(0)  'BB periods
            .ParameterValue(1) = ParameterValue(1)
            .ArrLineStyle(0) = ArrLineStyle(0)
            .ArrLineColor(0) = ArrLineColor(0)
            .ArrLineWidth(0) = ArrLineWidth(0)
        End With
        ' A failure here or in either channel call ends the run with no signals added.
        If oBBBandwidth.BBBandwidth(oDP, oIndicators, afBBDif, oPlot, bPlot) = False Then Exit Sub

        afClose = oDP.ArrClose
        If oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, ParameterValue(5), afHiHi) = False Then Exit Sub
        If oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, ParameterValue(5), afLoLo) = False Then Exit Sub

        ' Starting at the warmup keeps lBar - 1 and lBar - ATR Lookback at or above 0. With the
        ' defaults the first bar is 140: its bandwidth test reads bar 139, and it passes bar 120
        ' and 120 periods to ATREx.
        For lBar = Math.Max(WarmupPeriod(Nothing), lStartRec) To lEndRec
            ' The previous bar's bandwidth must be under ATR Multiplier times the ATREx value. For
            ' example, the limit is 6 when that value is 1.2 and the multiplier is 5.
            If afBBDif(lBar - 1) < (ParameterValue(4) * oDP.ATREx(lBar - ParameterValue(3), ParameterValue(2))) Then
                ' A close above the previous bar's highest high gives a long, and a close below
                ' its lowest low gives a short, both marked at the close. A bar that breaks
                ' neither adds nothing.
                If afClose(lBar) > afHiHi(lBar - 1) Then
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lBar, afClose(lBar), enuPCDChartZone.enuChartZonePricePlot)
                ElseIf afClose(lBar) < afLoLo(lBar - 1) Then
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lBar, afClose(lBar), enuPCDChartZone.enuChartZonePricePlot)
                End If

            End If
        Next lBar


    End Sub

End Class
