Imports System.Runtime.InteropServices

''' <summary>
''' Represents the collection of historical positions sorted in a sequence based on the account, position symbol and entry date.
''' </summary>
<Guid("9F462AD4-4FC5-46CA-A61B-9F3A2A45B977")> _
Public Interface IPositionHistCollection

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
    ''' Flattens the positions held by the managers into one list of IPosition, whereas Positions
    ''' returns the managers themselves. Unlike IPositionCollection, this collection is indexed only
    ''' by ID, not by account and symbol.
    ''' </summary>
    ReadOnly Property SubPositions() As List(Of IPosition)

    ''' <summary>
    ''' Array form of SubPositions for COM clients, because generic List(Of T) types are not visible
    ''' to COM. Only SubPositions and SubPositionsByAccount have array twins here; Positions and
    ''' both SubPositionsByUnderlyer overloads return lists only.
    ''' </summary>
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
    ''' Returns an array of managed positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

    ''' <summary>
    ''' Returns an array of managed positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition)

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
