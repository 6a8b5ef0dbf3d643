' Declares a two-level position model for COM clients. IPositionManager groups IPosition objects
' under an ID, account and instrument, and finds each one by symbol and symbol type. It also
' values long, short or all holdings using objects the caller passes in. IPositionCollection looks
' managers up by account and instrument parts or by ID. IPositionHistCollection looks them up by
' ID only and adds queries by date interval and underlyer. IPositionEventsNotify passes each
' affected IPosition to listeners.
Imports System.Runtime.InteropServices

#Region "Position Collection"
''' <summary>
''' Positions returns the manager objects themselves, while the SubPositions members return
''' IPosition objects, the element type each manager holds; the VB6-suffixed forms return arrays
''' instead of lists.
''' </summary>
<Guid("CFAA2E54-6909-4213-9E9D-1DF126B0DA9B")> _
Public Interface IPositionCollection

    Sub ClearPositions()
    ''' <summary>
    ''' Removal takes the manager object, so a caller holding only an ID or instrument parts fetches
    ''' the manager first through the Default property.
    ''' </summary>
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                                ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' The two Default overloads differ by parameter list, so both positions(account, symbol,
    ''' country, exchange, type) and positions(sID) work as indexer syntax.
    ''' </summary>
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                     ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface

''' <summary>
''' PositionUpdatedPL is a callback separate from PositionUpdated, so a listener can handle
''' profit-and-loss updates on their own; the History methods report changes to the historical
''' store.
''' </summary>
<Guid("D4C3B30F-FE5A-4A37-9420-B8EBF47D2D63")> _
Public Interface IPositionEventsNotify
    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
    Sub PositionUpdatedPL(ByVal oPosition As IPosition)
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)
    ReadOnly Property Name() As String
End Interface

#End Region

#Region "Position Managers"

''' <summary>
''' Lookup here goes by sID alone. The interval queries take dStart, dEnd and a bAggregate flag
''' whose effect is left to the implementation.
''' </summary>
<Guid("4F70084B-2594-401F-8D48-98D9BF58F7B0")> _
Public Interface IPositionHistCollection

#Region "Public Methods"
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, _
        ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
#End Region

#Region "Public Properties"

    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ReadOnly Property SubPositionsByAccountAndInterval(ByVal sAccountName As String, ByVal dStart As Date, _
                                                        ByVal dEnd As Date, ByVal bAggregate As Boolean) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountAndIntervalVB6(ByVal sAccountName As String, ByVal dStart As Date, _
                                                        ByVal dEnd As Date, ByVal bAggregate As Boolean) As IPosition()
    ''' <summary>
    ''' The second overload differs only by the extra dStartDate, so a call with five arguments
    ''' binds to this first one.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, _
                        ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, _
                ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
#End Region

End Interface

''' <summary>
''' Inheriting IComparable lets lists of managers be sorted. Within a manager, positions are found
''' by symbol and symbol type only, without country or exchange.
''' </summary>
<Guid("1B8AF209-9B6D-4F77-82D0-DA7C751BB3D3")> _
Public Interface IPositionManager
    Inherits IComparable

#Region "Public Methods"
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IPositionManager
    Overloads Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer
    ''' <summary>
    ''' Each valuation call needs an IOTUtility and an ITelvoDexager from the caller; the manager
    ''' exposes neither as a property.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    ''' <summary>
    ''' This GetSymbols fills only symbol and type arrays, matching the two-part key of the Default
    ''' property, whereas the collection-level GetSymbols also returns countries and exchanges.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
#End Region

#Region "Public Properties"
    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String

    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As List(Of IPosition)
    ReadOnly Property PositionsShortFirst() As List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer


#End Region

End Interface
#End Region
