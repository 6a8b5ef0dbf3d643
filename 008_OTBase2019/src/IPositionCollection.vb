Imports System.Runtime.InteropServices

''' <summary>
''' Represents the collection of position managers sorted in a sequence based on the position symbol.
''' </summary>
<Guid("3FA5578D-7D24-401A-A6FD-788EEEB0D907")> _
Public Interface IPositionCollection

    ''' <summary>
    ''' Exposes elements of the sorted list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' Exposes elements of the sorted list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Position(ByVal sID As String) As IPositionManager

    ''' <summary>
    ''' Returns an array of managed positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Positions() As List(Of IPositionManager)

    ''' <summary>
    ''' Returns a list of subordinate positions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SubPositions() As List(Of IPosition)

    ''' <summary>
    ''' Returns an array of subordinate positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SubPositionsVB6() As IPosition()

    ''' <summary>
    ''' Returns an array of managed positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)

    ''' <summary>
    ''' Returns an array of managed positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ''' <summary>
    ''' Returns number of positions in the collection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumPositions() As Integer

    ''' <summary>
    ''' Returns the number of position managers maintained for the sAccount.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Clears the collection
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearPositions()

    ''' <summary>
    ''' Removes an element from the list
    ''' </summary>
    ''' <param name="oPosition">Position manager to remove</param>
    ''' <remarks></remarks>
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    ''' <summary>
    ''' Returns true if an item with the specified symbol exists in the list
    ''' </summary>
    ''' <param name="sAccountName">string specifying the position account name</param>
    ''' <param name="sSymbol">string specifying position symbol</param>
    ''' <param name="sCountry">string specifying position country</param>
    ''' <param name="sExchange">string specifying position exchange</param>
    ''' <param name="nSymbolType">symbol type of the position</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Returns true if an item with the specified ID exists in the list
    ''' </summary>
    ''' <param name="sID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsPosition(ByVal sID As String) As Boolean

    ''' <summary>
    ''' Returns an array of position managers for the specified account.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <returns>An array of position managers maintained for the account, 'Nothing' if no positions for the account exist in the collection, or 'null' array of size zero if there are no positions for the account</returns>
    ''' <remarks></remarks>
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

    ''' <summary>
    ''' Adds an element to the list; Key for the element is formed from its 'Symbol' property.
    ''' </summary>
    ''' <param name="oPosition">Position manager to add</param>
    ''' <remarks></remarks>
    Sub AddPosition(ByVal oPosition As IPositionManager)

    ''' <summary>
    ''' Returns the number of all fully or partially closed position managers created for the account.
    ''' </summary>
    ''' <param name="sAccountName">account name to be cheked for the existence of any position manager</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function NumActive(ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Returns the number of pending position managers created for the account.
    ''' </summary>
    ''' <param name="sAccountName">account name to be cheked for the existence of any pending position manager</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function NumPending(ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Returns the lists of symbols
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="asSymbols"></param>
    ''' <param name="asCountries"></param>
    ''' <param name="asExchanges"></param>
    ''' <param name="anSymbolTypes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

End Interface
