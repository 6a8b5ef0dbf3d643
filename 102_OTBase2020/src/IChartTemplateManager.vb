''' <summary>
''' Returns the default template name, looks templates up by name (optionally creating them), and
''' lists template names.
''' </summary>
Public Interface IChartTemplateManager

    Function GetDefaultTemplate() As String
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetTemplateNames(ByRef asNames() As String) As Integer

End Interface
