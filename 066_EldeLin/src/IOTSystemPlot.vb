' Declares the two COM-facing interfaces of a chart plot, each pinned by a Guid attribute from
' InteropServices. IOTSystemPlot is the drawing side: code that draws adds price lines,
' indicators, poly-lines, signals, text and scales to a plot area, and reads back its graphs and
' palette. IOTSystemPlotEx is the lifetime side: a graph manager calls Initialize with the data
' provider, timeframe, caption, plot type and area, then names the plot, and finally calls
' Terminate.
Imports System.Runtime.InteropServices

''' <summary>
''' The plot as systems, indicators and stops see it through the interfaces (CSystemPlotBase).
''' </summary>
<Guid(IOTSystemPlotGUID)> _
Public Interface IOTSystemPlot
    Function NumGraphs() As Integer
    Function GetGraph(ByVal lIndex As Integer) As IOTGraph
    Property Scale() As String
    Property PlotArea() As enuPCDChartZone
    Sub PlotPriceLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    ''' <summary>
    ''' The Full variants take ByRef scale minimum and maximum arrays that the Price variants lack,
    ''' so a call can change the caller's scale arrays.
    ''' </summary>
    Sub PlotFullLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotPriceIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    ''' <summary>
    ''' X and Y are two-dimensional arrays, and the per-line arrays (box, point count, style index,
    ''' color, style, width) go with nNumLines.
    ''' </summary>
    Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByVal nNumLines As Integer, ByRef alLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)
    Sub PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
    Sub PlotFullScaleAuto(ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
    Sub PlotFullScaleAuto()
    Sub PlotFullSignals(ByVal oSignals As CSignalsExBase)
    Sub PlotFullIndicator(ByVal nStartRecord As Integer, ByVal nEndRecord As Integer, ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    Sub PlotFullSignals(ByVal oSignals As CSignalsExBase, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single)
    ''' <summary>
    ''' This overload types the color and font as Object, so they bind late. The three-argument
    ''' overload below leaves width, height, color, font and format out.
    ''' </summary>
    Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lColor As Object, ByRef oFont As Object, ByVal nFormat As enuTextFormat)
    Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)
    ReadOnly Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer
    Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afMinScaleValue() As Single, ByRef afMaxScaleValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lColor As Integer)
End Interface

''' <summary>
''' The plot as the chart manager creates and removes it (CSystemPlotExBase).
''' </summary>
<Guid(IOTSystemPlotExGUID)> _
Public Interface IOTSystemPlotEx
    ''' <summary>
    ''' Takes the concrete COTDPBase and the IOTGraphManager that will own the plot, together with
    ''' the timeframe pair and the target area.
    ''' </summary>
    Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As COTDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal nPlotType As enuPlotType, ByVal nPlotArea As enuPCDChartZone)
    Property Name() As String
    Sub Terminate(ByVal bGraphsOnly As Boolean)
    Property ProgID() As String
End Interface
