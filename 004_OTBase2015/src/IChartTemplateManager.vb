' Looks up chart templates by name, optionally creating missing ones, and counts names.
Option Explicit On


Public Interface IChartTemplateManager
    Function GetDefaultTemplate() As String
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer
End Interface
