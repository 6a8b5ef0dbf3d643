''' <summary>
''' Finds templates by name, optionally creating missing ones, lists names and gives the default.
''' </summary>
Public Interface IChartTemplateManager
  Function GetDefaultTemplate() As String
  Function GetTemplate(sName As String, bCreateIfMissing As Boolean) As IChartTemplate
  Function GetTemplateNames(ByRef asNames() As String) As Integer
End Interface
