Imports EldeLin

Partial Public Class CSystemVelroniaRSI

    ''' <summary>
    ''' Velronia value from the RSI of the closes and of the streaks; signals and plot as in
    ''' modVelroniaSignals.VelroniaSignals.
    ''' </summary>
    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afVelronia() As Single = Nothing
        If Not CalculateVelronia(oDP, oIndicators, CInt(mafParamValue(0)), 0, CInt(mafParamValue(1)), CInt(mafParamValue(2)), enuVelroniaIndicator.enuRSI, oPlot, afVelronia) Then Exit Sub
        VelroniaSignals(afVelronia, CInt(mafParamValue(2)), mafParamValue(3), mafParamValue(4), lStartRec, lEndRec, oSignals, oPlot, bPlot, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub

End Class

Partial Public Class CSystemVelroniaStoch

    ''' <summary>
    ''' Velronia value from the stochastics (%K Periods slowed by %K Long Periods) of the closes and
    ''' of the streaks; parameters 4 and 5 are the levels.
    ''' </summary>
    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afVelronia() As Single = Nothing
        If Not CalculateVelronia(oDP, oIndicators, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), enuVelroniaIndicator.enuStochastics, oPlot, afVelronia) Then Exit Sub
        VelroniaSignals(afVelronia, CInt(mafParamValue(3)), mafParamValue(4), mafParamValue(5), lStartRec, lEndRec, oSignals, oPlot, bPlot, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub

End Class

Partial Public Class CSystemVelroniaWilliamsR

    ''' <summary>
    ''' Velronia value from the Williams %R of the closes and of the streaks.
    ''' </summary>
    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afVelronia() As Single = Nothing
        If Not CalculateVelronia(oDP, oIndicators, CInt(mafParamValue(0)), 0, CInt(mafParamValue(1)), CInt(mafParamValue(2)), enuVelroniaIndicator.enuWilliams, oPlot, afVelronia) Then Exit Sub
        VelroniaSignals(afVelronia, CInt(mafParamValue(2)), mafParamValue(3), mafParamValue(4), lStartRec, lEndRec, oSignals, oPlot, bPlot, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub

End Class

Module modVelroniaSignals

    ''' <summary>
    ''' Long on the bar the Velronia value falls under Low Level, short on the bar it rises over High
    ''' Level. Values start at Percentile Periods (nFirstRec), so crossings are judged from the bar
    ''' after it. The plot is the value as a histogram on a 0 to 100 scale marked at the two levels.
    ''' </summary>
    Friend Sub VelroniaSignals(ByVal afVelronia() As Single, ByVal nFirstRec As Integer, ByVal fLowLevel As Single, ByVal fHighLevel As Single, _
                               ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                               ByVal lColor As Integer, ByVal nStyle As enuLineStyle, ByVal nWidth As Short)
        Dim lRec As Integer
        For lRec = Math.Max(lStartRec, nFirstRec + 1) To lEndRec
            If afVelronia(lRec) < fLowLevel AndAlso afVelronia(lRec - 1) >= fLowLevel Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, lRec)
            ElseIf afVelronia(lRec) > fHighLevel AndAlso afVelronia(lRec - 1) <= fHighLevel Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lRec)
            End If
        Next

        If bPlot AndAlso nFirstRec <= lEndRec Then
            Dim afMin(lEndRec) As Single
            Dim afMax(lEndRec) As Single
            For lRec = 0 To lEndRec
                afMax(lRec) = 100
            Next
            oPlot.PlotFullScaleCustom(2, {fLowLevel, fHighLevel}, {fLowLevel.ToString(), fHighLevel.ToString()}, afMin, afMax, False, oPlot.Palette(enuPCDPalette.enuPalScale))
            oPlot.PlotFullHistogram(nFirstRec, lEndRec, 0, afVelronia, lColor, nStyle, nWidth, afMin, afMax)
            oPlot.PlotFullSignals(oSignals, afMin, afMax)
        End If
    End Sub

End Module
