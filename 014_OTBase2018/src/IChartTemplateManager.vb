''' <summary>
''' Finds chart templates by name, optionally creating a missing one, reports the default template
''' name, and lists all names along with their count.
''' </summary>
Public Interface IChartTemplateManager

    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate
    Function GetDefaultTemplate() As String
    Function GetTemplateNames(ByRef asNames() As String) As Integer '1 based

End Interface
