' Declares the COM-visible contract for a single trading order and for a keyed collection of
' orders. IOrder groups several nested enumerations with properties covering the instrument,
' quantities, prices and fill state. These enumerations classify an order's kind, price type,
' side, lifecycle event, time in force and offset settings. IOrder also has Clone, CopyProperties
' and a binary write/read pair. IOrderCollection stores IOrder objects under an order-number
' string and answers lookups by account, symbol parts, underlyer or token. Fixed GUIDs give COM
' clients a stable identity for each interface and enum.
Imports System.Runtime.InteropServices

''' <summary>
''' Inheriting IComparable obliges every implementer to provide CompareTo, which lets a List(Of
''' IOrder) be ordered with its default Sort; how two orders compare is up to the implementing
''' class.
''' </summary>
<Guid("44D44682-939D-40A1-9F5D-06ED03358BE4")> _
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' Members of each enum here take values from 0 in declaration order, so enuStockFuture is 0
    ''' and enuSpreadB is 5. Inserting or reordering members renumbers everything after them, which
    ''' matters wherever these values are written to a stream or passed to COM clients.
    ''' </summary>
    <Guid("58A0CE11-5D01-468F-9E2A-F2BE6A5AF282")> _
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    <Guid("A5882D72-C606-423D-8668-B2C64F3ABE15")> _
    Enum enuOrderType
        enuNoOrder
        enuAON
        enuCondOrdLimit
        enuCondOrdMarket
        enuDiscretionary
        enuHidden
        enuLimit
        enuLimitClose
        enuLimitOpen
        enuLimitTrail
        enuLimitTTO
        enuMarket
        enuMarketClose
        enuMarketOpen
        enuMarketTrail
        enuMarketTTO
        enuNormal
        enuNOW
        enuPartial
        enuPNP
        enuReserve
        enuReserveDisc
        enuReserveTTO
        enuReservePEG
        enuStopLimit
        enuStopMarket
        enuStopTTO
        enuStopLimitTTO
        enuStopTrail
        enuThru
        enuTrailingStop
        enuTTOOrder
        enuLimitStop
        enuBarOpen
        enuNextDayMOC
    End Enum

    <Guid("1F45720F-FD0D-4F11-A017-C10101F3E64B")> _
    Enum enuOrderAction
        ''' <summary>
        ''' enuNoAction is 0, the default of an unassigned enuOrderAction variable, so an unset side
        ''' can be told apart from enuBuy, which is 1.
        ''' </summary>
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <Guid("8F7CFC4E-7D18-4738-9F57-23AC6E5310D3")> _
    Enum enuOrderEvent
        enuOrderNotSubmitted
        enuOrderAcknowleged
        enuOrderLive
        enuOrderExecuted
        enuOrderCanceled
        enuOrderRejected
        enuOrderEnter
        enuOrderRemoved
        enuOrderPriceUpdate
        enuOrderCancelRejected
        enuOrderReplacePlaced
        enuOrderReplaceRejected
        enuOrderExecuting
        enuOrderStopped
        enuOrderSubmitted
        enuOrderPendingCancel
        enuOrderExpired
    End Enum

    <Guid("8654BB7F-29EE-40CE-B73C-BF97C2A57AF4")> _
    Enum enuTimeInForce
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    <Guid("F54362B0-4C8F-4906-BEF7-89F1ECD9AD26")> _
    Enum enuOffsetDirection
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior
        enuBelowOpen
        enuAboveOpen
        enuBidAskSpread
        enuAboveFairValue
        enuBelowFairValue
    End Enum

    <Guid("28F81CBE-9CE5-47AF-9353-F441C2C24D56")> _
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        enuOffsetUnitPip
        enuOffsetUnitUnderlierATRs
    End Enum

    ''' <summary>
    ''' Clone returns a new IOrder, while CopyProperties fills the existing instance from
    ''' oOrderSource. Which members either method copies, and whether objects such as OptionContract
    ''' or MultiLegs end up shared, is up to the implementation.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)
    ''' <summary>
    ''' FromBinary has to read fields in exactly the order and types that ToBinary wrote them,
    ''' because BinaryReader carries no field names or markers; a property added to the stream means
    ''' changing both methods together.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property PriceFactor() As Double
    Property Margin() As Double
    Property Acknowledged() As Boolean
    Property Submitted() As Boolean
    Property BarSubmittedDate() As DateTime
    Property BarExecutedDate() As DateTime
    Property OrderClass() As enuOrderClass
    Property OrderAction() As enuOrderAction

    Property ExecutionDate() As DateTime
    Property ExecutionPrice() As Double
    Property OrderEvent() As enuOrderEvent
    Property OrderDate() As DateTime
    ''' <summary>
    ''' OrderBeingReplaced is itself an IOrder, so one order can hold a link to another order.
    ''' </summary>
    Property OrderBeingReplaced() As IOrder
    Property OrderNumber() As String
    Property OrderType() As enuOrderType
    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double
    ''' <summary>
    ''' The quantity properties are Single, so fractional amounts fit but large counts lose
    ''' exactness past about seven significant digits; for example, 16777217 cannot be held and
    ''' becomes 16777216.
    ''' </summary>
    Property Quantity() As Single
    Property QuantityFilledLast() As Single
    Property QuantityFilled() As Single
    Property QuantityRemaining() As Single
    Property QuantityInPosition() As Single
    Property Replaceable() As Boolean
    Property Route() As String
    Property LimitPrice() As Double
    Property StopPrice() As Double
    Property StopLossType() As Boolean
    Property TimeInForce() As enuTimeInForce
    Property TimeLimit() As Integer
    Property OrderAtTime() As Date
    Property Token() As String
    Property Message() As String
    ''' <summary>
    ''' NumMultiLegs is a separately settable count beside the MultiLegs list, so this contract
    ''' itself does not tie it to MultiLegs.Count.
    ''' </summary>
    Property MultiLeg() As Boolean
    Property NumMultiLegs() As Integer
    Property MultiLegs() As List(Of IMultiLeg)
    Property MultiLegDescription() As String

End Interface

#Region "Order Collection Interfaces"
''' <summary>
''' AddOrder takes the order-number key separately from the order, and the Default property lets
''' callers write orders(sOrderNumber) for both lookup and assignment.
''' </summary>
<Guid("FBC8D9EF-32E8-419F-AC94-BD2446C673B9")> _
Public Interface IOrderCollection

    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    ''' <summary>
    ''' ContainsOrders matches on the instrument's own five identifying parts, while
    ''' ContainsOrdersByUnderlyer takes the same five parameters and matches them against the
    ''' underlyer.
    ''' </summary>
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)
    ''' <summary>
    ''' OrdersVB6 returns its orders through a ByRef array instead of a List, alongside an Integer
    ''' result.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer
    ''' <summary>
    ''' Symbols come back through four ByRef arrays holding the same four parts (symbol, country,
    ''' exchange, symbol type) that the other lookups take as keys.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                            ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
#End Region
