Imports System.Runtime.InteropServices

''' <summary>
''' History counterpart of IPositionCollection. Lookup and the indexer work by ID only, with no
''' five-part key and no active or pending counts. SubPositionsByUnderlyer has an extra overload
''' that also takes a start date. The VB6 properties return arrays because COM clients cannot
''' consume List(Of T).
''' </summary>
<Guid("24E59C2F-3A4E-403C-9EBB-1F62DF1E75E7")> _
Public Interface IPositionHistCollection

    ' Clear everything
    Sub ClearPositions()

    ' Remove the specified item
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    ' Find out whether or not the specified CID exists in the list
    Function ContainsPosition(ByVal sID As String) As Boolean


    ' Create a Positions List per account (this is to be used in a read only format)
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

    ' Add the specified Position or replace it if it exists
    Sub AddPosition(ByVal oPosition As IPositionManager)

    ' Get the unique set of symbols for the given account
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Indexer that returns the specified positions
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

    ' Get all sub positions in the collection for specified account and symbol
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

    ' Get all sub positions in the collection for specified account and symbol
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition)

    ' Get the number of Positions in the collection
    ReadOnly Property NumPositions() As Integer

    ' Get the number of Positions in the collection
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
