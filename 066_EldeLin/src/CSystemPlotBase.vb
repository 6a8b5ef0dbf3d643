' CSystemPlotBase declares the whole drawing surface as abstract members, so a derived class has
' to supply every Plot* routine. The routines come in Price, Volume and Full families that repeat
' the same shapes: line, indicator, polyline, text and signals. Scale arrays appear only on Full
' members, and most of them carry them. The only code here is a few convenience overloads. Each
' fills in the arguments it lacks and forwards to the abstract full form, so a call made through
' the IOTSystemPlot interface ends in the derived class's implementation.
Imports System.Runtime.InteropServices

''' <summary>
''' The plot a system, indicator or stop draws on. The host's chart supplies it (OSGraphs
''' CSystemPlot through CSystemPlotExBase).
''' </summary>
Public MustInherit Class CSystemPlotBase
    Implements IOTSystemPlot

    ''' <summary>
    ''' Together with GetGraph this is the IOTSystemPlot way to walk the plot's graphs by index.
    ''' Which lIndex values are valid is left to the derived class.
    ''' </summary>
    Public MustOverride Function NumGraphs() As Integer Implements IOTSystemPlot.NumGraphs
    Public MustOverride Function GetGraph(ByVal lIndex As Integer) As IOTGraph Implements IOTSystemPlot.GetGraph
    ''' <summary>
    ''' This member has no Implements clause, unlike Scale and PlotArea, so a caller that holds only
    ''' IOTSystemPlot cannot read it.
    ''' </summary>
    Public MustOverride ReadOnly Property PlotType() As enuPlotType
    Public MustOverride Property Scale() As String Implements IOTSystemPlot.Scale
    Public MustOverride Property PlotArea() As enuPCDChartZone Implements IOTSystemPlot.PlotArea
    ''' <summary>
    ''' The colour comes back as an Integer, the same type that the lLineColor and nLineColor
    ''' arguments of the Plot* members take.
    ''' </summary>
    Public MustOverride ReadOnly Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements IOTSystemPlot.Palette
    ''' <summary>
    ''' The three price-line forms differ in how they give the x end points: Integer positions here,
    ''' records plus an enuBarPos in PlotPriceLineEx, and Single x values in PlotPriceLineExEx. Only
    ''' this form is part of IOTSystemPlot.
    ''' </summary>
    Public MustOverride Sub PlotPriceLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceLine
    Public MustOverride Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotPriceLineExEx(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotPriceVerticalMarker(ByVal nRecord As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)
    Public MustOverride Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    ''' <summary>
    ''' This takes the same arguments as PlotPriceLine. The Volume members mirror the Price members
    ''' but carry no scale arrays.
    ''' </summary>
    Public MustOverride Sub PlotVolumeLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    ''' <summary>
    ''' The scale arrays are ByRef, so an implementation may assign new arrays back to the caller's
    ''' variables. What they hold on return is decided by the derived class.
    ''' </summary>
    Public MustOverride Sub PlotFullLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullLine
    ''' <summary>
    ''' The values cover the record range nStartRecord to nEndRecord. How afValues is indexed
    ''' against that range is left to the implementation.
    ''' </summary>
    Public MustOverride Sub PlotPriceIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotPriceIndicator
    ''' <summary>
    ''' The geometry arrives as two-dimensional afX and afY arrays together with one-dimensional
    ''' per-line arrays. nNumLines is passed separately rather than taken from the array bounds.
    ''' </summary>
    Public MustOverride Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short) Implements IOTSystemPlot.PlotPriceMultiPolyLine
    Public MustOverride Sub PlotVolumeIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public Overloads MustOverride Sub PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single) Implements IOTSystemPlot.PlotFullIndicator
    ''' <summary>
    ''' The WithColors variants take their arrays ByVal, unlike most plain forms. The implementation
    ''' cannot rebind the caller's variables, but it can still change the array elements.
    ''' </summary>
    Public MustOverride Sub PlotFullIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
    Public MustOverride Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
    Public MustOverride Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotPricePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Public MustOverride Sub PlotFullPolyLineWithColors(ByVal anRecords() As Integer, ByVal afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
    ''' <summary>
    ''' The heatmap is the one Full member that takes scalar fMinValue and fMaxValue instead of
    ''' scale min/max arrays.
    ''' </summary>
    Public MustOverride Sub PlotFullHeatmap(ByVal fValue As Single, ByVal fMinValue As Single, ByVal fMaxValue As Single, ByVal nNumLines As Integer, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef alLineColor() As Integer)
    ''' <summary>
    ''' nNumTicks is passed alongside the afValues and asText arrays. bDefaultLabels and lColor
    ''' control how the labels are drawn.
    ''' </summary>
    Public MustOverride Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lColor As Integer) Implements IOTSystemPlot.PlotFullScaleCustom
    ''' <summary>
    ''' This needs Overloads because a concrete PlotFullScaleAuto with no parameters is declared
    ''' further down under the same name.
    ''' </summary>
    Public Overloads MustOverride Sub PlotFullScaleAuto(ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single) Implements IOTSystemPlot.PlotFullScaleAuto
    ''' <summary>
    ''' Only the Full signals member is mapped to IOTSystemPlot. The Price and Volume signal members
    ''' are reachable only through this class type.
    ''' </summary>
    Public MustOverride Sub PlotPriceSignals(ByVal oSignals As CSignalsExBase)
    Public MustOverride Sub PlotVolumeSignals(ByVal oSignals As CSignalsExBase)
    Public Overloads MustOverride Sub PlotFullSignals(ByVal oSignals As CSignalsExBase, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single) Implements IOTSystemPlot.PlotFullSignals
    ''' <summary>
    ''' lColor and oFont are typed As Object, so the implementation sees them late-bound. oFont is
    ''' ByRef and can be replaced for the caller.
    ''' </summary>
    Public MustOverride Overloads Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTSystemPlot.PlotPriceText
    Public MustOverride Overloads Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String) Implements IOTSystemPlot.PlotPriceText
    Public MustOverride Overloads Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
    Public MustOverride Overloads Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
    Public MustOverride Overloads Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
    Public MustOverride Overloads Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    ''' <summary>
    ''' fLevel is passed with the values as a separate Single.
    ''' </summary>
    Public MustOverride Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    ''' <summary>
    ''' Unlike the histogram members, this one takes no values array: it gets a record range, fLevel
    ''' and one colour array.
    ''' </summary>
    Public MustOverride Sub PlotFullDotsWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal alLineColor() As Integer, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
    Public MustOverride Sub PlotFullHistogramWithColors(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, ByVal afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal afScaleMinValue() As Single, ByVal afScaleMaxValue() As Single)
    Public MustOverride Sub PlotPriceIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotVolumeIndicatorWithColors(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Public MustOverride Sub PlotVolumePolyLineWithColors(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumRec As Integer, ByVal alLineColor() As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

    ' The short forms pass no scale arrays (Nothing) to the full forms.
    Public Overloads Sub PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short) Implements IOTSystemPlot.PlotFullIndicator
        ' Passing the literal Nothing to ByRef parameters makes the compiler use temporaries.
        ' Anything the full form writes back to the scale arrays is therefore lost to this caller.
        PlotFullIndicator(nStartRecord, nEndRecord, afValues, lLineColor, nLineStyle, nLineWidth, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' This is the no-argument member of IOTSystemPlot.PlotFullScaleAuto. It is mapped to the
    ''' interface here, so the derived class does not implement it.
    ''' </summary>
    Public Overloads Sub PlotFullScaleAuto() Implements IOTSystemPlot.PlotFullScaleAuto
        PlotFullScaleAuto(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Interface callers that do not care about scale use this form. The derived class only has to
    ''' implement the three-argument overload.
    ''' </summary>
    Public Overloads Sub PlotFullSignals(ByVal oSignals As CSignalsExBase) Implements IOTSystemPlot.PlotFullSignals
        PlotFullSignals(oSignals, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The optional parameters default to zero width, zero height and no colour. For example,
    ''' PlotPriceText(5, 10.5, "x", 20) forwards (5, 10.5, "x", 20, 0, Nothing, Nothing,
    ''' enuTextFormatLeftTop).
    ''' </summary>
    Public Overloads Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, Optional ByVal fWidth As Single = 0, Optional ByVal fHeight As Single = 0, Optional ByVal lColor As Object = Nothing)
        ' With eight arguments this call binds to the abstract full overload and not back to this
        ' method. No font is passed, and the text is always formatted left-top.
        PlotPriceText(lRecord, fValue, sText, fWidth, fHeight, lColor, Nothing, enuTextFormat.enuTextFormatLeftTop)
    End Sub

End Class
