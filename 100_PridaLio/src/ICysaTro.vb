''' <summary>
''' Queries an external source for whether it is installed and running, its lists by name and id,
''' and one list's symbols.
''' </summary>
Public Interface ICysaTro
    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer
End Interface
