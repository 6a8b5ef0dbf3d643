''' <summary>
''' Chart template contracts: a template fills a colour array for a chart zone, area and record
''' range and loads plottables, and the manager gets, lists or creates templates by name.
''' </summary>
Public Interface IChartTemplate

    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean
    Sub LoadPlottable(ByVal oPlottable As CPlottableBase)
End Interface

Public Interface IChartTemplateManager

    Function GetDefaultTemplate() As String
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer
    Sub CleanupOmniLanguage()
End Interface
