' Declares installed and running checks, plus list lookups that fill ByRef arrays of names, ids or
' tSymbol values.
Imports OpenTick
#Region " Interfaces "
Public Interface ICysaTro
    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean

    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer
End Interface

#End Region
