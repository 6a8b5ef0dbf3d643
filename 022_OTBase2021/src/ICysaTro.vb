''' <summary>
''' Probes installation and running state, then reads list names, list ids and the symbols of one
''' list.
''' </summary>
Public Interface ICysaTro

    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer

End Interface
