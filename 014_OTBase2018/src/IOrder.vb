' Defines the order contract used across the program. It holds the enumerations that classify an
' order's type, action, time in force, offset, class and lifecycle event, and the members every
' order object must expose. Implementers copy themselves through Clone and CopyProperties and
' persist through the ToBinary and FromBinary pair. Because the interface inherits IComparable,
' implementers must also supply CompareTo, which lets lists of orders be sorted with the default
' comparer. The fixed Guid attributes give the interface and each enum a stable COM identity, so
' changing one breaks COM clients built against the old identity.
Imports System.Runtime.InteropServices

<Guid("044DF87C-C0EB-4255-8D8B-A9BC1B3FD504")> Public Interface IOrder
    Inherits IComparable
    '==========================================================================================================
    '= Enumerations
    '==========================================================================================================
    'Order Type
    'Ordered in menu order
    <Guid("A63C9E0C-CAAC-410F-865D-EC0451289961")> Enum enuOrderType
        ''' <summary>
        ''' No values are assigned, so members are numbered from 0 in declaration order. enuNoOrder
        ''' is 0 and is the value any new enuOrderType variable holds; further down, enuLimit is 6
        ''' and enuMarket is 11.
        ''' </summary>
        enuNoOrder
        enuAON               'All/None
        enuCondOrdLimit 'Conditional Order - Limit
        enuCondOrdMarket    'Conditional Order - Market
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
        enuPNP  'Price, Not To Exceed
        enuReserve
        enuReserveDisc
        enuReserveTTO
        enuReservePEG
        enuStopLimit    'STP Limit
        enuStopMarket   'STP
        enuStopTTO
        enuStopLimitTTO
        enuStopTrail
        enuThru
        enuTrailingStop
        enuTTOOrder
        enuLimitStop
        ''' <summary>
        ''' enuBarOpen, the last member, is 33. Inserting a member anywhere above it renumbers every
        ''' member below, so integers already stored or exchanged would then decode as different
        ''' order types; appending at the end keeps existing values.
        ''' </summary>
        enuBarOpen
    End Enum

    <Guid("FCDEFE17-D976-4B05-BD6E-3447BD6D977F")> Enum enuOrderAction
        ''' <summary>
        ''' enuNoAction is 0, the default, so an order whose action was never set reads as having no
        ''' action rather than as a Buy.
        ''' </summary>
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <Guid("AF6479F6-A671-44C1-BEB5-4703CC0AF8B2")> Enum enuTimeInForce
        enuNone
        enuDay      'Day
        enuDayNB    'Day not held (Do not hold my order)
        enuDayPlus  'Day Plus
        enuGTC      'Good Till Canceled
        enuIOC      'Immediate or Canceled
        enuOPG      'Day on open
    End Enum

    <Guid("3B93D740-C0FD-4FE8-BF57-7F5432796386")> Enum enuOffsetDirection
        ''' <summary>
        ''' This enum has no "none" member. Its default value 0 is enuAboveClose, so an unset offset
        ''' direction cannot be told apart from a deliberate above-close offset.
        ''' </summary>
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

    <Guid("38D1B48B-AC27-4509-AD4B-2CC8F98C2DF8")> Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        enuOffsetUnitPip
        enuOffsetUnitUnderlierATRs
    End Enum

    <Guid("18651097-6A97-4682-886D-91329C36F18F")> Enum enuOrderClass
        ''' <summary>
        ''' enuStockFuture is 0, so an order whose class is never assigned reads as a stock or
        ''' future order, not as an option or spread.
        ''' </summary>
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    <Guid("A2CDF262-85A0-416A-9453-BDD56F449694")> Enum enuOrderEvent
        ''' <summary>
        ''' enuOrderNotSubmitted is 0, the default. The members are not declared in lifecycle order:
        ''' enuOrderSubmitted is 14 while enuOrderExecuted is 3, so comparing numeric values does
        ''' not tell which stage came first.
        ''' </summary>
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

    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)
    ''' <summary>
    ''' BinaryWriter output carries no field names or markers. FromBinary must therefore read the
    ''' same fields, types and order that ToBinary writes, or every later field is misread.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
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
    ''' <summary>
    ''' This holds the replaced order as an IOrder object reference, not as an order number string.
    ''' </summary>
    Property OrderBeingReplaced() As IOrder
    Property OrderNumber() As String
    Property OrderType() As enuOrderType
    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double

    'Replace Order Pricing
    Property Quantity() As Single
    Property QuantityFilledLast() As Single
    Property QuantityFilled() As Single
    Property QuantityRemaining() As Single
    Property QuantityInPosition() As Single
    Property Replaceable() As Boolean


    'Order Info
    Property Route() As String
    Property LimitPrice() As Double
    Property StopPrice() As Double
    Property StopLossType() As Boolean
    Property TimeInForce() As enuTimeInForce
    Property TimeLimit() As Integer
    Property OrderAtTime() As Date
    Property Token() As String
    Property Message() As String

    'MultiLegs
    Property MultiLeg() As Boolean
    '--
    '-- To communicate between app(s) only
    '--
    Property NumMultiLegs() As Integer
    Property MultiLegs() As List(Of IMultiLeg)
    '-- include for pattern association
    Property MultiLegDescription() As String

    '--
    '-- End of transmissable
    '--

End Interface
