''' <summary>
''' Reports whether the component is installed and running, lists named lists by id, and returns one
''' list's symbols.
''' </summary>
Public Interface ICysaTro

    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer

End Interface
