''' <summary>
''' Produces an Integer colour array for a record range of one chart zone and area.
''' </summary>
Public Interface IChartTemplate
  Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean
End Interface
