''' <summary>
''' Looks up chart templates by name, optionally creating a missing one, and lists template names
''' into a ByRef array.
''' </summary>
Public Interface IChartTemplateManager

    Function GetDefaultTemplate() As String
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer

End Interface
