''' <summary>
''' IChartTemplate fills a caller-supplied Integer colour array for a record range of a data object.
''' IChartTemplateManager lists template names, gives the default one, and fetches templates,
''' optionally creating missing ones.
''' </summary>
Public Interface IChartTemplate
    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean
End Interface

Public Interface IChartTemplateManager
    Function GetDefaultTemplate() As String
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer
End Interface
