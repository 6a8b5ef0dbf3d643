Imports System.Runtime.InteropServices

''' <summary>
''' Holds IPositionManager entries, each carrying an account and an underlying symbol. The
''' SubPositions members flatten these to IPosition. The VB6 variants return arrays because COM
''' clients cannot consume generic List(Of T).
''' </summary>
<Guid("403C4293-E9DB-4B3E-A5C7-363CB5670937")> _
Public Interface IPositionCollection

    ' Clear everything
    Sub ClearPositions()

    ' Remove the specified item
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    ' Find out whether or not the specified CID exists in the list
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' This overload is keyed by the manager's ID string instead of the five-part account and
    ''' symbol key. Exported COM type libraries expose overloads under suffixed names.
    ''' </summary>
    Function ContainsPosition(ByVal sID As String) As Boolean

    ' Create a Positions List per account (this is to be used in a read only format)
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

    ' Add the specified Position or replace it if it exists
    Sub AddPosition(ByVal oPosition As IPositionManager)

    ' Get the number of active positions for the given account
    Function NumActive(ByVal sAccountName As String) As Integer

    ' Get the number of pending positions for the given account
    Function NumPending(ByVal sAccountName As String) As Integer

    ' Get the unique set of symbols for the given account
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Indexer that returns the specified positions
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' Looks up by IPositionManager.ID rather than by account and symbol fields.
    ''' </summary>
    Default Property Position(ByVal sID As String) As IPositionManager

    ' Get all positions in the collection as a List
    ReadOnly Property Positions() As List(Of IPositionManager)

    ' Get all positions in the collection as a multilayer List
    ReadOnly Property SubPositions() As List(Of IPosition)

    ' Get all positions in the collection as a list (VB6 version)
    ReadOnly Property SubPositionsVB6() As IPosition()

    ' Get all sub positions in the collection for specified account (.NET version)
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)

    ' Get all sub positions in the collection for specified account (.VB6 version)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ' Get the number of Positions in the collection
    ReadOnly Property NumPositions() As Integer

    ' Get the number of Positions in the collection
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
