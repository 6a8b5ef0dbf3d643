' Declares the contract an order object exposes: symbol and underlyer keys, account, order type,
' action, prices, quantities, dates and state, plus nested enumerations that classify these
' values. Implementers inherit IComparable, so lists of orders can be sorted with List.Sort. An
' order can be copied into a new object through Clone or into an existing one through
' CopyProperties. ToBinary and FromBinary form a pair over a binary stream. The Guid attributes
' give COM clients fixed identities for the interface and for each enumeration.
Imports System.Runtime.InteropServices
<Guid("8bc5f9a4-1e9b-43c9-989c-8d7da64ccf1c")> _
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' Clone hands back a separate object, while CopyProperties fills an existing instance from a
    ''' source, so references that others already hold to the target stay valid.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)
    ''' <summary>
    ''' FromBinary has to read the same fields, in the same order and with the same types, that
    ''' ToBinary wrote; otherwise every later value in the stream is misread.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Each member carries an explicit number, so reordering members keeps what COM clients and
    ''' stored integers mean. The numbers do not follow a lifecycle, e.g. enuOrderSubmitted is 14
    ''' while enuOrderExecuted is 3, so comparing values numerically does not rank states in time.
    ''' </summary>
    <Guid("2526a51f-af1a-43f4-bf4b-9f0eaeda1aea")> Enum enuOrderEvent
        ''' <summary>
        ''' Being zero, this is what an enuOrderEvent variable holds before anything assigns it.
        ''' </summary>
        enuOrderNotSubmitted = 0
        enuOrderAcknowleged = 1
        enuOrderLive = 2
        enuOrderExecuted = 3
        enuOrderCanceled = 4
        enuOrderRejected = 5
        enuOrderEnter = 6
        enuOrderRemoved = 7
        enuOrderPriceUpdate = 8
        enuOrderCancelRejected = 9
        enuOrderReplacePlaced = 10
        enuOrderReplaceRejected = 11
        enuOrderExecuting = 12
        enuOrderStopped = 13
        enuOrderSubmitted = 14
        enuOrderPendingCancel = 15
        enuOrderExpired = 16
    End Enum

    <Guid("BE723882-7E6B-4EA7-B04A-4F44CD414C9F")> Enum enuOrderAction
        ''' <summary>
        ''' Zero, so an unassigned enuOrderAction variable reads as enuNoAction.
        ''' </summary>
        enuNoAction = 0
        enuBuy = 1
        enuSell = 2
        enuSellShort = 3
        enuCover = 4
    End Enum

    ''' <summary>
    ''' No member of IOrder uses this type; other code reaches it as IOrder.enuOffsetUnit.
    ''' </summary>
    <Guid("7C760DBF-CE13-4AD3-BA95-BDE2D017B4C8")> Enum enuOffsetUnit
        enuOffsetUnitNone = 0
        enuOffsetUnitATR = 1
        enuOffsetUnitPercent = 2
        enuOffsetUnitPoints = 3
        enuOffsetVirtualLevel = 4
        enuOffsetUnitPip = 5
        enuOffsetUnitUnderlierATRs = 6
    End Enum

    ''' <summary>
    ''' IOrderSupport and IRoute take these values to decide which order types are allowed;
    ''' enuNoOrder at 0 is the default of an unset variable.
    ''' </summary>
    <Guid("6104566D-11BD-4E82-BCED-31E423AACCAC")> Enum enuOrderType
        enuNoOrder = 0
        enuAON = 1
        enuCondOrdLimit = 2
        enuCondOrdMarket = 3
        enuDiscretionary = 4
        enuHidden = 5
        enuLimit = 6
        enuLimitClose = 7
        enuLimitOpen = 8
        enuLimitTrail = 9
        enuLimitTTO = 10
        enuMarket = 11
        enuMarketClose = 12
        enuMarketOpen = 13
        enuMarketTrail = 14
        enuMarketTTO = 15
        enuNormal = 16
        enuNOW = 17
        enuPartial = 18
        enuPNP = 19
        enuReserve = 20
        enuReserveDisc = 21
        enuReserveTTO = 22
        enuReservePEG = 23
        enuStopLimit = 24
        enuStopMarket = 25
        enuStopTTO = 26
        enuStopLimitTTO = 27
        enuStopTrail = 28
        enuThru = 29
        enuTrailingStop = 30
        enuTTOOrder = 31
        enuLimitStop = 32
        enuBarOpen = 33
        enuNextDayMOC = 34
    End Enum
    ''' <summary>
    ''' Zero here is enuStockFuture rather than a none member, so an OrderClass that was never
    ''' assigned reads as enuStockFuture.
    ''' </summary>
    <Guid("7D3C4FD0-C9C8-4B1A-A8D4-878D4B00684D")> Enum enuOrderClass
        enuStockFuture = 0
        enuCall = 1
        enuPut = 2
        enuSpread = 3
        enuSpreadA = 4
        enuSpreadB = 5
    End Enum

    ''' <summary>
    ''' enuNone is the zero default; IOrderSupport and IRoute check these values per order type or
    ''' per route.
    ''' </summary>
    <Guid("138C5F1D-53CA-47DC-8E68-747D50F4FEE0")> Enum enuTimeInForce
        enuNone = 0
        enuDay = 1
        enuDayNB = 2
        enuDayPlus = 3
        enuGTC = 4
        enuIOC = 5
        enuOPG = 6
    End Enum
    ''' <summary>
    ''' Like enuOffsetUnit, no member of IOrder uses this type; zero is enuAboveClose, the value of
    ''' an unset variable.
    ''' </summary>
    <Guid("847D0E1C-36B9-4D45-ABD0-2C291FC8BDD6")> Enum enuOffsetDirection
        enuAboveClose = 0
        enuAboveHigh = 1
        enuBelowClose = 2
        enuBelowLow = 3
        enuAbovePriorFill = 4
        enuBelowPriorFill = 5
        enuAboveClosePrior = 6
        enuAboveHighPrior = 7
        enuBelowClosePrior = 8
        enuBelowLowPrior = 9
        enuBelowOpen = 10
        enuAboveOpen = 11
        enuBidAskSpread = 12
        enuAboveFairValue = 13
        enuBelowFairValue = 14
    End Enum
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
    Property BarSubmittedDate() As Date
    Property BarExecutedDate() As Date
    Property OrderClass() As enuOrderClass
    Property OrderAction() As enuOrderAction
    Property ExecutionDate() As Date
    Property ExecutionPrice() As Double
    Property OrderEvent() As enuOrderEvent
    Property OrderDate() As Date
    Property OrderBeingReplaced() As IOrder
    Property OrderNumber() As String
    Property OrderType() As enuOrderType
    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double
    ''' <summary>
    ''' Quantities are Single, which stores whole numbers exactly only up to 16,777,216. Quantity,
    ''' QuantityFilled and QuantityRemaining are separate properties that the interface does not
    ''' keep in step.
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
    Property OrderAtTime() As Date
    Property Token() As String
    Property Message() As String
    ''' <summary>
    ''' MultiLeg, NumMultiLegs and MultiLegs are independent properties; nothing here ties
    ''' NumMultiLegs to MultiLegs.Count.
    ''' </summary>
    Property MultiLeg() As Boolean
    Property NumMultiLegs() As Integer
    Property MultiLegs() As Generic.List(Of IMultiLeg)
    Property MultiLegDescription() As String
End Interface
