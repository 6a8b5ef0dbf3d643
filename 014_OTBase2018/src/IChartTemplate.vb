''' <summary>
''' Supplies one colour per record from nStartRec to nEndRec through the ByRef anColor array, and
''' returns success.
''' </summary>
Public Interface IChartTemplate

    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean

End Interface
