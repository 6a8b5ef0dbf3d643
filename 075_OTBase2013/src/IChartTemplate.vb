Option Strict Off
Option Explicit On

'------------------------------------------------------------------------------------------
Public Interface IChartTemplate
    '------------------------------------------------------------------------------------------
    '   One number from a color array from the template
    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor() As Integer) As Boolean

End Interface

''' <summary>
''' Templates are identified by name: GetDefaultTemplate returns one, and GetTemplate and
''' GetTemplateNames use the same strings.
''' </summary>
Public Interface IChartTemplateManager
    '------------------------------------------------------------------------------------------
    '   The default template name
    Function GetDefaultTemplate() As String

    '------------------------------------------------------------------------------------------
    '   Get or create a template
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate

    '------------------------------------------------------------------------------------------
    '   Return all the template names defined
    Function GetTemplateNames(ByRef asNames() As String) As Integer

End Interface
