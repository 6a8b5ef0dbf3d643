''' <summary>
''' Contract for a chart template that fills a color array over a record range and loads plottables.
''' </summary>
Public Interface IChartTemplate
    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean
    Sub LoadPlottable(ByVal oPlottable As CPlottableBase)
End Interface
