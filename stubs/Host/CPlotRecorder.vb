''' <summary>
''' The plot handed to plug-ins: OSGraphs' CSystemPlot, with the Plot* calls that draw values and
''' lines recorded instead of drawn, because CSystemPlot draws on the chart window (its graph
''' manager and picture: palette, panels, scales), which a console host does not have. Its other
''' members stay CSystemPlot's; with no chart, Palette gives 0 and the other drawing calls draw
''' nothing. Made for the bars, its graph manager is the chart's geometry (CHostChart). Print
''' writes what was recorded.
''' </summary>
Public Class CPlotRecorder
    Inherits OSGraphs.CSystemPlot

    Private Class CPlotCall
        Public Name As String
        Public StartRec As Integer
        Public EndRec As Integer
        Public Values() As Single
        Public EndValue As Single
        Public Text As String
        Public Colors() As Integer
    End Class

    Private ReadOnly moCalls As New List(Of CPlotCall)
    Private ReadOnly moChart As IOTGraphManager
    Private ReadOnly moDP As CBarsDP

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A plot on a chart of these bars.
    ''' </summary>
    Public Sub New(ByVal oDP As CBarsDP)
        moChart = CHostChart.Create(oDP)
        moDP = oDP
    End Sub

    Public Overrides ReadOnly Property GraphManager() As IOTGraphManager
        Get
            Return moChart
        End Get
    End Property

    Private Sub Record(ByVal sName As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afValues() As Single)
        moCalls.Add(New CPlotCall With {.Name = sName, .StartRec = nStartRec, .EndRec = nEndRec, .Values = CType(afValues.Clone(), Single())})
    End Sub

    Private Sub RecordLine(ByVal sName As String, ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single)
        moCalls.Add(New CPlotCall With {.Name = sName, .StartRec = nX1, .EndRec = nX2, .Values = {fY1}, .EndValue = fY2})
    End Sub

    Public Overrides Sub PlotPriceIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Record("PlotPriceIndicator", nStartRecord, nEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotPriceIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Record("PlotPriceIndicatorWithColors", nStartRecord, nEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotVolumeIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Record("PlotVolumeIndicator", nStartRecord, nEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Record("PlotFullIndicator", nStartRecord, nEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotFullIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        Record("PlotFullIndicatorWithColors", nStartRecord, nEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        Record("PlotFullHistogram", lStartRecord, lEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotFullHistogramWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
        Record("PlotFullHistogramWithColors", lStartRecord, lEndRecord, afValues)
    End Sub
    Public Overrides Sub PlotPriceLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        RecordLine("PlotPriceLine", nX1, fY1, nX2, fY2)
    End Sub
    Public Overrides Sub PlotFullLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
        RecordLine("PlotFullLine", nX1, fY1, nX2, fY2)
    End Sub
    Public Overrides Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        PlotPriceText(lRecord, fValue, sText)
    End Sub
    Public Overrides Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
        moCalls.Add(New CPlotCall With {.Name = "PlotPriceText", .StartRec = lRecord, .Values = {fValue}, .Text = sText})
    End Sub
    Public Overrides Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
        moCalls.Add(New CPlotCall With {.Name = "PlotFullText", .StartRec = lRecord, .Values = {fValue}, .Text = sText})
    End Sub
    Public Overrides Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        RecordLine("PlotPriceLineEx", lStartRecord, fStartValue, lEndRecord, fEndValue)
    End Sub
    Public Overrides Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        For i As Integer = 0 To nNumRec - 2
            RecordLine("PlotPricePolyLine", anRecords(i), afValues(i), anRecords(i + 1), afValues(i + 1))
        Next
    End Sub
    ''' <summary>One row of a heat map at fValue: a color (red * 65536 + green * 256 + blue) per record.</summary>
    Public Overrides Sub PlotFullHeatmap(ByVal fValue As Single, ByVal fMinValue As Single, ByVal fMaxValue As Single, ByVal nNumLines As Integer, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef alLineColor() As Integer)
        moCalls.Add(New CPlotCall With {.Name = "PlotFullHeatmap", .StartRec = lStartRecord, .EndRec = lEndRecord, .Values = {fValue}, .Colors = CType(alLineColor.Clone(), Integer())})
    End Sub
    ''' <summary>Line i runs through the points (afX(i, k), afY(i, k)), k below anNumPoints(i).</summary>
    Public Overrides Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)
        For i As Integer = 0 To nNumLines - 1
            For k As Integer = 0 To anNumPoints(i) - 2
                RecordLine("PlotPriceMultiPolyLine", CInt(afX(i, k)), afY(i, k), CInt(afX(i, k + 1)), afY(i, k + 1))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The signals of the price panel as the plot places them: a buy (its bit set) at its bar's low, else a sell at its bar's high.
    ''' </summary>
    Public Overrides Sub PlotPriceSignals(ByVal oSignals As CSignalsExBase)
        Dim anRecs() As Integer = oSignals.ArrRecordNumbers
        Dim anSignals() As enuSignals = oSignals.ArrSignals
        Dim anZones() As enuPCDChartZone = oSignals.ArrZone
        For i As Integer = 0 To oSignals.NumberOfSignals - 1
            If anZones(i) <> enuPCDChartZone.enuChartZonePricePlot Then Continue For
            Dim nSignal As enuSignals = If((anSignals(i) And enuSignals.enuSignalsLong) = enuSignals.enuSignalsLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort)
            If (anSignals(i) And nSignal) <> nSignal Then Continue For
            moCalls.Add(New CPlotCall With {.Name = "PlotPriceSignals", .StartRec = anRecs(i), .Text = nSignal.ToString(),
                                            .Values = {If(nSignal = enuSignals.enuSignalsLong, moDP.Low(anRecs(i)), moDP.High(anRecs(i)))}})
        Next
    End Sub

    ''' <summary>
    ''' Each recorded call in order: a series as one line per record with its date and value, a
    ''' line as its two end points, a heat-map row as its value and its colors in hex (RRGGBB).
    ''' </summary>
    Public Sub Print(ByVal oDP As CBarsDP)
        If moCalls.Count = 0 Then Console.WriteLine("  (nothing plotted)")
        For Each oCall As CPlotCall In moCalls
            If oCall.Text IsNot Nothing Then
                Console.WriteLine("  {0} rec {1} at {2}: {3}", oCall.Name, oCall.StartRec, Num(oCall.Values(0)), oCall.Text)
                Continue For
            End If
            If oCall.Colors IsNot Nothing Then
                Console.WriteLine("  {0} row at {1} recs {2}..{3}: {4}", oCall.Name, Num(oCall.Values(0)), oCall.StartRec, oCall.EndRec,
                                  String.Join(" ", oCall.Colors.Skip(Math.Max(0, oCall.StartRec)).Take(oCall.EndRec - Math.Max(0, oCall.StartRec) + 1).Select(Function(n) n.ToString("X6"))))
                Continue For
            End If
            If oCall.Name.Contains("Line") Then
                Console.WriteLine("  {0} rec {1} at {2} to rec {3} at {4}", oCall.Name, oCall.StartRec, Num(oCall.Values(0)), oCall.EndRec, Num(oCall.EndValue))
                Continue For
            End If
            Console.WriteLine("  {0} recs {1}..{2}", oCall.Name, oCall.StartRec, oCall.EndRec)
            For nRec As Integer = Math.Max(0, oCall.StartRec) To Math.Min(oCall.EndRec, Math.Min(oCall.Values.Length, oDP.NumRec) - 1)
                Console.WriteLine("    {0}  {1}", oDP.DateText(nRec), Num(oCall.Values(nRec)))
            Next
        Next
    End Sub

End Class
