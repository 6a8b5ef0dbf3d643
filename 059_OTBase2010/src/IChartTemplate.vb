' GetColorArray fills anColor for a record range in one chart zone and area; the manager fetches
' templates by name and can create one on request.
Option Strict Off
Option Explicit On


Public Interface IChartTemplate

    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean

End Interface

Public Interface IChartTemplateManager
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
End Interface
