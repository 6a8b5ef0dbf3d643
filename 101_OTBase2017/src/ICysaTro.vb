' Reports whether the source is installed and running, then returns lists as parallel name and id
' arrays, and each list's symbols.
Option Strict Off
Option Explicit On
Public Interface ICysaTro
    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean

	Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer
End Interface
