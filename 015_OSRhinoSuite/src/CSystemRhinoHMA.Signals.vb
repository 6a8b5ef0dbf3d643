Partial Public Class CSystemRhinoHMA

    ''' <summary>
    ''' The Rhino HullMA indicator's Hull line and colours for this Period: a buy where the line
    ''' turns to its up colour, a sell where it turns to its down colour. Plotted as the Rhino HMA
    ''' Up and Down lines.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, _
                           ByVal bPlot As Boolean)
        Dim oHMA As New CRhinoHMA()
        Dim afHMA() As Single = Nothing
        Dim anColor() As Integer = Nothing
        Dim anPlotColor() As Integer
        Dim nLast As Integer = Math.Min(nEndRec, oDP.NumRec - 1)
        Dim nPeriod As Integer = CInt(ParameterValue(0))
        Dim n As Integer

        oHMA.ParameterValue(0) = ParameterValue(0)
        If nPeriod > nLast Then Exit Sub
        If Not oHMA.CalcIndicatorValue(oDP, oIndicators, False, Nothing, afHMA, anColor) Then Exit Sub

        ' The indicator colours with its own up (0) and down (1) colours, the plot with this
        ' system's; bars before the first two-close run stay uncoloured (0).
        anPlotColor = New Integer(oDP.NumRec - 1) {}
        For n = nPeriod To nLast
            If anColor(n) = oHMA.ArrLineColor(0) Then
                anPlotColor(n) = manLineColor(0)
            ElseIf anColor(n) = oHMA.ArrLineColor(1) Then
                anPlotColor(n) = manLineColor(1)
            End If
            If n > nStartRec AndAlso anColor(n) <> anColor(n - 1) Then
                If anColor(n) = oHMA.ArrLineColor(0) Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, n)
                ElseIf anColor(n) = oHMA.ArrLineColor(1) Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, n)
                End If
            End If
        Next n

        If bPlot Then
            Call oPlot.PlotPriceIndicatorWithColors(nPeriod + CInt(Math.Sqrt(nPeriod)) - 2, nLast, afHMA, anPlotColor, manLineStyle(0), manLineWidth(0))
        End If
    End Sub

End Class
