Option Explicit On
Option Strict On


''' <summary>
''' Carries no Guid attribute, unlike the other interfaces here. GetLists fills a name array and an
''' id array and returns an Integer.
''' </summary>
Public Interface ICysaTro


    ''' <summary>
    ''' IsInstalled and IsRunning are separate checks.
    ''' </summary>
    Function IsInstalled() As Boolean

    Function IsRunning() As Boolean

    ''' <summary>
    ''' Gets the list of lists from CysaTro
    ''' </summary>
    ''' <param name="asListsNames"></param>
    ''' <param name="asListsIds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLists(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer

    ''' <summary>
    ''' Retrieves the symbols of a specific list
    ''' </summary>
    ''' <param name="sListId"></param>
    ''' <param name="aoSymbols"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetListSymbols(ByVal sListId As String, ByRef aoSymbols() As tSymbol) As Integer

End Interface
