' Declares the COM-visible position contracts in layers. IPosition is one holding, with its
' transaction list, quantities and profit figures. IPositionManager groups IPosition objects,
' looked up by symbol and symbol type, under an ID, an account and a symbol. IPositionCollection
' finds managers by a five-value symbol key or by ID, and IPositionHistCollection finds them by ID
' and can list sub-positions by underlyer. Both IPosition and IPositionManager offer binary
' serialization, Clone and CopyProperties, and IPositionEventsNotify is the callback sink.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <EXCLUDE />
<Guid("68FB3B32-06C3-4C6F-8A7C-812082C2197A")> _
Public Interface IPositionCollection
	Sub ClearPositions()
	''' <summary>
	''' Removal takes the manager object itself, whereas ContainsPosition and the default Position
	''' property find managers by key.
	''' </summary>
	Sub RemovePosition(ByVal oPosition As IPositionManager)

	Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
	''' <summary>
	''' There are two lookup keys: account plus the symbol, country, exchange and symbol-type tuple,
	''' or the sID string that matches IPositionManager.ID.
	''' </summary>
	Function ContainsPosition(ByVal sID As String) As Boolean

	Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

	Sub AddPosition(ByVal oPosition As IPositionManager)

	''' <summary>
	''' Both counts are per account name.
	''' </summary>
	Function NumActive(ByVal sAccountName As String) As Integer
	Function NumPending(ByVal sAccountName As String) As Integer

	''' <summary>
	''' Fills four parallel ByRef arrays, so index i across them describes one symbol, and returns
	''' an Integer.
	''' </summary>
	Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

	''' <summary>
	''' The default property is overloaded: five key values or a single ID string both index the
	''' collection directly.
	''' </summary>
	Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
	Default Property Position(ByVal sID As String) As IPositionManager

	ReadOnly Property Positions() As List(Of IPositionManager)
	''' <summary>
	''' SubPositions lists IPosition objects, while Positions lists IPositionManager objects.
	''' </summary>
	ReadOnly Property SubPositions() As List(Of IPosition)
	''' <summary>
	''' The VB6-suffixed members return arrays rather than List(Of IPosition).
	''' </summary>
	ReadOnly Property SubPositionsVB6() As IPosition()
	ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
	ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
	ReadOnly Property NumPositions() As Integer
	ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
''' <EXCLUDE />
<Guid("73D4780B-0F1D-4219-819D-BB879C8377CF")> _
Public Interface IPositionHistCollection
	Sub ClearPositions()
	Sub RemovePosition(ByVal oPosition As IPositionManager)

	''' <summary>
	''' Unlike IPositionCollection, the history collection offers lookup by ID only.
	''' </summary>
	Function ContainsPosition(ByVal sID As String) As Boolean

	Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)

	Sub AddPosition(ByVal oPosition As IPositionManager)

	Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

	Default Property Position(ByVal sID As String) As IPositionManager

	ReadOnly Property Positions() As List(Of IPositionManager)
	ReadOnly Property SubPositions() As List(Of IPosition)
	ReadOnly Property SubPositionsVB6() As IPosition()
	ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
	ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
	''' <summary>
	''' There are two overloads: this one limits the result with dStartDate, and the next one takes
	''' no date.
	''' </summary>
	ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition)
	ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
	ReadOnly Property NumPositions() As Integer
	ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
''' <EXCLUDE />
<Guid("8F8C4064-D30B-4D44-86AF-BA18843A6A75")> _
Public Interface IPosition
	Inherits IComparable

	''' <summary>
	''' Sequential layout keeps the fields in declaration order for interop marshalling, and
	''' sOrderNumber is marshalled as a BSTR.
	''' </summary>
	<StructLayout(LayoutKind.Sequential), Guid("5B262C09-312A-4678-8BE3-243C6EE1F1C8")> _
	Structure TypePositionTransaction
		<MarshalAs(UnmanagedType.BStr)> _
		Public sOrderNumber As String
		Public dTransDate As Date
		Public nOrderAction As IOrder.enuOrderAction
		Public nOrderType As IOrder.enuOrderType
		Public fQuantity As Single
		Public dPrice As Double
		Public dCommission As Double
		Public dFees As Double
		Public dAmount As Double
	End Structure

       ''' <summary>
       ''' FromBinary has to read fields in the same order and types that ToBinary writes them,
       ''' because a BinaryReader stream carries no field markers.
       ''' </summary>
       Sub ToBinary(ByVal oWriter As BinaryWriter)
       Sub FromBinary(ByVal oReader As BinaryReader)

       Function Clone() As IPosition
       Sub CopyProperties(ByVal oPositionSource As IPosition)

       ''' <summary>
       ''' Its nine arguments line up one-for-one with the fields of TypePositionTransaction.
       ''' </summary>
       Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
       ''' <summary>
       ''' Takes a transaction number and then the transaction values, without a fees argument.
       ''' </summary>
       Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
       Sub DeleteTransaction(ByVal nTransNumber As Integer)

       Property AccountName() As String
       Property Symbol() As String
       Property Country() As String
       Property Exchange() As String
       Property SymbolType() As enuSymbolType
	''' <summary>
	''' The underlyer fields mirror Symbol, Country, Exchange and SymbolType, and OptionContract
	''' holds an IOption.
	''' </summary>
	Property UnderlyerSymbol() As String
	Property UnderlyerCountry() As String
	Property UnderlyerExchange() As String
	Property UnderlyerSymbolType() As enuSymbolType
	Property ManagerID() As String
	Property OptionContract() As IOption
       Property PriceFactor() As Double
       Property Margin() As Double
       ''' <summary>
       ''' Advisor is an Integer, the same type IAdvisorCollection uses for its keys.
       ''' </summary>
       Property Advisor() As Integer
       Property Memo() As String
	Property Periodicity() As enuPeriodicity
	Property Compression() As Short
	Property EntryDate() As Date
	Property ExitDate() As Date
       Property EntryPrice() As Double
       Property ExitPrice() As Double
	''' <summary>
	''' BarEntryDate and BarExitDate are separate from EntryDate and ExitDate.
	''' </summary>
	Property BarEntryDate() As Date
	Property BarExitDate() As Date
	Property LastPrice() As Double
       ''' <summary>
       ''' Quantities are Single, while prices, margin and profit figures are Double.
       ''' </summary>
       Property AggregateQuantity() As Single
       Property CloseableQuantity() As Single
       Property PendingBuyQuantity() As Single
       Property PendingSellQuantity() As Single
       Property BarsInTrade() As Integer
       Property CurrentPL() As Double
       Property RealizedPL() As Double
       Property CurrentCommission() As Double

       ReadOnly Property NumTransactions() As Integer
	''' <summary>
	''' TypePositionTransaction is a Structure, so this returns a copy. Changing its fields does not
	''' change the stored transaction; EditTransaction is the member that takes new values.
	''' </summary>
	Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
	ReadOnly Property Transactions() As TypePositionTransaction()
End Interface
''' <EXCLUDE />
<Guid("38CDFCF6-3678-470E-9A05-868A55616486")> _
Public Interface IPositionManager
	Inherits IComparable

	''' <summary>
	''' The manager has the same serialization rule as IPosition: FromBinary must read exactly what
	''' ToBinary wrote, in the same order.
	''' </summary>
	Sub ToBinary(ByVal oWriter As BinaryWriter)
	Sub FromBinary(ByVal oReader As BinaryReader)
	Function Clone() As IPositionManager
	Sub CopyProperties(ByVal oSource As IPositionManager)

	Sub ClearPositions()
	Sub RemovePosition(ByVal oPosition As IPosition)

	''' <summary>
	''' Inside a manager, positions are keyed by symbol and symbol type only, with no country or
	''' exchange.
	''' </summary>
	Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

	Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

	Sub AddPosition(ByVal oPosition As IPosition)

	Function NumActive() As Integer
	Function NumPending() As Integer

       ''' <summary>
       ''' The three value functions take the same two helper objects, IOTUtility and ITelvoDexager,
       ''' and split the total into all, long and short positions.
       ''' </summary>
       Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
       Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
       Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

	''' <summary>
	''' Fills two parallel ByRef arrays, symbols and symbol types, and returns an Integer.
	''' </summary>
	Function GetSymbols(ByRef asSymbols As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

	Property ID() As String
	Property AccountName() As String
	Property Symbol() As String
	Property Country() As String
	Property Exchange() As String
	Property SymbolType() As enuSymbolType
       Property Grouping() As String

       ''' <summary>
       ''' Default property, so a manager can be indexed with a symbol and a symbol type.
       ''' </summary>
       Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

	ReadOnly Property Positions() As List(Of IPosition)

	ReadOnly Property NumPositions() As Integer
	ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer
End Interface
''' <EXCLUDE />
<Guid("44DB6E7C-8E50-4848-89EB-CEDDF4245C18")> _
Public Interface IPositionEventsNotify
	''' <summary>
	''' PositionUpdatedPL is a separate callback from PositionUpdated, and the history events have
	''' their own three callbacks.
	''' </summary>
	Sub PositionAdded(ByVal oPosition As IPosition)
	Sub PositionRemoved(ByVal oPosition As IPosition)
	Sub PositionUpdated(ByVal oPosition As IPosition)
	Sub PositionUpdatedPL(ByVal oPosition As IPosition)

	Sub PositionHistoryAdded(ByVal oPosition As IPosition)
	Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
	Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

	ReadOnly Property Name() As String
End Interface
