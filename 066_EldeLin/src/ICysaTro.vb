Public Interface ICysaTro
    ' Common functionalities for market screen object which replaces the old OTTV screen
    ' updated from ScreenActionCriteria class in OSIB.dll ver.1.1.27.1-4

    ' General functions
    '=================================
    Function IsInstalled() As Boolean
    Function IsRunning() As Boolean

    ' Information functions
    '=================================
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer
    Function GetListSymbols(ByVal sListId As String, ByRef atSymbols() As TypeCysaTroSymbol, ByVal nOutAtSeconds As Integer) As Integer
End Interface
