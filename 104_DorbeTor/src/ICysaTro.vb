Option Strict On
Option Explicit On

' CysaTro object interface
Public Interface ICysaTro

    Function IsInstalled() As Boolean

    Function IsRunning() As Boolean

    ''' <summary>
    ''' Both arrays are ByRef, so the callee can replace whatever arrays the caller passed in.
    ''' </summary>
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer

    '--------------------------------------------------------------------------------------------------------------
    ' Method:       GetListSymbols
    '
    ' Inputs:       sListId(String)                 Code of the list (key in the Lists data table)
    '
    '               atSymbols(TypeCysaTroSymbol)An array to populate with the symbols found
    '
    '               nOutAtSeconds(Integer)          If atSymbols was allocated with nOutAtSeconds == 0,
    '                                               then the size of atSymbols array will be determined by
    '                                               GetListSymbols and the symbol information filled in.
    '                                               If nOutAtSeconds > 0, then the array is assumed to
    '                                               have been allocated (correctly) and only the first
    '                                               nOutAtSeconds symbols found will be returned.
    '                                               if nOutAtSeconds < 0, then the size of atSymbols
    '                                               will be determined by GetListSymbols without symbol
    '                                               information being filled in.
    '
    ' Returns:      Integer                         Number of symbols found
    '                                               -1 if the list is not found
    '                                               -2 an there was a (GUI) error retrieving the data
    '
    ' Description:  Retrieves all the symbols in the specified list.
    '               This is for retrieving a whole list at once.
    '--------------------------------------------------------------------------------------------------------------
    Function GetListSymbols(ByVal sListId As String, ByRef atSymbols() As TypeCysaTroSymbol, ByVal nOutAtSeconds As Integer) As Integer

End Interface
