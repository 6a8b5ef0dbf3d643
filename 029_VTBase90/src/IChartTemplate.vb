''' <summary>
''' Fills anColor with colors for the records from nStartRec to nEndRec of a data object's chart
''' zone and area, reporting success as a Boolean.
''' </summary>
Public Interface IChartTemplate

    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String,
        ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean

End Interface
