Option Explicit On

Partial Public Class CSystemRhinoBands

    '*******************************************************************************
    ' Signals where the trigger comes back inside the bands after it went beyond one by more than
    ' Strength percent of the band width: back above the lower band is a buy, back below the upper
    ' band a sell. The Rhino Bands stop closes the position when the trigger leaves the other band.
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, _
                           ByVal bPlot As Boolean)
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afTrigger() As Single = Nothing
        Dim fMargin As Single
        Dim nSide As Integer
        Dim n As Integer
        ' First record where both averages have a full period.
        Dim nFirst As Integer = Math.Max(nStartRec, Math.Max(CInt(ParameterValue(0)), CInt(ParameterValue(1))) - 1)

        If nFirst > nEndRec Then Exit Sub
        If Not CRhinoBands.CalcBands(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), afUpper, afLower, afTrigger) Then Exit Sub

        ' nSide remembers the band the trigger last went beyond: -1 lower, 1 upper, 0 none.
        For n = nFirst To nEndRec
            fMargin = ParameterValue(2) / 100 * (afUpper(n) - afLower(n))
            If afTrigger(n) < afLower(n) - fMargin Then
                nSide = -1
            ElseIf afTrigger(n) > afUpper(n) + fMargin Then
                nSide = 1
            ElseIf nSide = -1 AndAlso afTrigger(n) >= afLower(n) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, n)
                nSide = 0
            ElseIf nSide = 1 AndAlso afTrigger(n) <= afUpper(n) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, n)
                nSide = 0
            End If
        Next n

        If bPlot Then
            Call oPlot.PlotPriceIndicator(nFirst, nEndRec, afUpper, manLineColor(0), manLineStyle(0), manLineWidth(0))
            Call oPlot.PlotPriceIndicator(nFirst, nEndRec, afLower, manLineColor(1), manLineStyle(1), manLineWidth(1))
            Call oPlot.PlotPriceIndicator(nFirst, nEndRec, afTrigger, manLineColor(2), manLineStyle(2), manLineWidth(2))
        End If
    End Sub

End Class
