''' <summary>
''' Fills a ByRef color array for a record range of a chart zone.
''' </summary>
Public Interface IChartTemplate
    ' Template functions
    Function GetColorArray(oDP As COTDPBase, nChartZone As enuPCDChartZone, sArea As String, nStartRec As Integer, nEndRec As Integer, ByRef anColor() As Integer) As Boolean
End Interface
