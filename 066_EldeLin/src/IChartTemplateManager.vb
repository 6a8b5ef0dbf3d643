''' <summary>
''' Contract for finding chart templates by name, optionally creating them, and listing their names.
''' </summary>
Public Interface IChartTemplateManager
    Function GetDefaultTemplate() As String
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer
    Sub CleanupOmniLanguage()
End Interface
