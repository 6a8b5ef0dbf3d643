''' <summary>
''' Looks up chart templates by name, optionally creating missing ones, and lists names.
''' </summary>
Public Interface IChartTemplateManager
    Function GetTemplate(sName As String, bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer
    Function GetDefaultTemplate() As String
End Interface
