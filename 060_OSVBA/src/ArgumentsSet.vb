''' <summary>
''' Holds one argument's name, type and two flags, with constructors that fill different subsets and
''' leave the rest at structure defaults.
''' </summary>
Friend Structure ArgumentsSet
    Public sArgumentName As String
    Public sArgumentType As String
    Public sParameterName As String
    Public sOriArgument As String
    Public bIsBar As Boolean
    Public bIsArray As Boolean
#Region "initialisation"
    Public Sub New(ByVal sName As String)
        sArgumentName = sName
        ' The type defaults to Single here, while sParameterName and sOriArgument stay Nothing and
        ' both flags stay False.
        sArgumentType = "Single"
    End Sub
#End Region 'initialisation
#Region "tools"
    Public Sub New(ByVal sName As String, ByVal sType As String, ByVal bBar As Boolean)
        sArgumentName = sName
        sArgumentType = sType
        bIsBar = bBar
        ' Unlike the name-only constructor, this one initialises the two text fields; bIsArray
        ' stays False.
        sParameterName = ""
        sOriArgument = ""
    End Sub
    Public Sub New(ByVal sName As String, ByVal sType As String, ByVal bBar As Boolean, ByVal bArray As Boolean)
        sArgumentName = sName
        sArgumentType = sType
        bIsBar = bBar
        bIsArray = bArray
        sParameterName = ""
        sOriArgument = ""
    End Sub
#End Region 'tools
End Structure
