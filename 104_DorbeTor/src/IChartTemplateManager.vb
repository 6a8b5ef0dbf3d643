' Looks up chart templates by name, optionally creating a missing one. It also fills a ByRef array
' of template names with an Integer result and reports the default template name.
Option Strict On
Option Explicit On

Public Interface IChartTemplateManager

    Function GetDefaultTemplate() As String

    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate

    Function GetTemplateNames(ByRef asNames() As String) As Integer

    Sub CleanupOmniLanguage()

End Interface
