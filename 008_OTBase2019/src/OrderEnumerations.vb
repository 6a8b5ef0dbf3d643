Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

''' <summary>
''' Interface describing the order object
''' </summary>
''' <remarks></remarks>
<Guid("6C0DECD9-4EC6-4146-91DA-376609C48231")> _
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' Returns cloned object
    ''' </summary>
    Function Clone() As IOrder

    ''' <summary>
    ''' Copies properties from source.
    ''' </summary>
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' Writes the object to the binary stream.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    ''' <summary>
    ''' Reads the object from binary stream
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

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
    ''' Quantities are Single, so fractional amounts are allowed, but whole numbers above 16,777,216
    ''' are not all exact. For example, 16,777,217 is stored as 16,777,216.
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
    Property MultiLeg() As Boolean
    ''' <summary>
    ''' NumMultiLegs is set separately from MultiLegs, and this contract does not keep it equal to
    ''' MultiLegs.Count.
    ''' </summary>
    Property NumMultiLegs() As Integer
    Property MultiLegs() As List(Of IMultiLeg)
    Property MultiLegDescription() As String

    ''' <summary>
    ''' Different symbol/contract types for orders
    ''' </summary>
    <Guid("D044E20D-FCDD-4CDC-A33D-40C4C30C1116")> _
    Enum enuOrderClass
        ''' <summary>
        ''' An unset enuOrderClass field holds 0, which reads as enuStockFuture.
        ''' </summary>
        enuStockFuture = 0                              ' underlyer
        enuCall = 1                                                     ' call
        enuPut = 2                                                      ' put
        enuSpread = 3                                                   ' spread order (for multi-leg orders)
        enuSpreadA = 4
        enuSpreadB = 5
    End Enum


    ''' <summary>
    ''' Describe the actions taken on an order
    ''' </summary>
    <Guid("7D1CB090-6830-4BBE-89D3-F987205B87A2")> _
    Enum enuOrderAction
        ''' <summary>
        ''' Only enuNoAction has an explicit value. The rest run 1 to 4 in listed order, so
        ''' inserting a member renumbers every member after it.
        ''' </summary>
        enuNoAction = 0
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum


    ''' <summary>
    ''' An order traverses through various stages (events) in its lifecycle
    ''' </summary>
    <Guid("B09B0BA5-AB76-4743-9EC1-6E5A66E23520")> _
    Enum enuOrderEvent
        ''' <summary>
        ''' Values are explicit and do not follow lifecycle order: enuOrderSubmitted is 14, after
        ''' enuOrderExecuted at 3. Events therefore cannot be ordered by comparing their values. A
        ''' new event takes the next free number, 17.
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

    ''' <summary>
    ''' Describe various order types, such as limit, market or stop
    ''' </summary>
    <Guid("67E472F8-0C2C-489D-8727-6ECC6B48CD6D")> _
    Enum enuOrderType
        ''' <summary>
        ''' Members after enuNoOrder are numbered by position, so enuLimit is 6 and enuBarOpen is
        ''' 33. Inserting or reordering members shifts every later value.
        ''' </summary>
        enuNoOrder = 0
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
        enuReservePEG       'Pegged to Reserve order (Interactive Brokers)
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
    End Enum
    ''' <summary>
    ''' Order validity: for what period of time is the order valid for (for example, good till canceled, day, ...)
    ''' </summary>
    <Guid("607C4FA9-C34E-46FB-88C8-D3F75010BAE0")> _
    Enum enuTimeInForce
        ''' <summary>
        ''' enuNone is 0 and the rest follow in listed order, from enuDay at 1 to enuOPG at 6.
        ''' </summary>
        enuNone = 0
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    ''' <summary>
    ''' Offset direction for order generation orders
    ''' </summary>
    <Guid("61E4B802-CFF0-413D-8AA6-C7B1AFEBD618")> _
    Enum enuOffsetDirection
        ''' <summary>
        ''' No member is given a value, so enuAboveClose is 0 and an uninitialized field reads as
        ''' enuAboveClose. There is no "none" member. enuBelowFairValue is 14.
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

    ''' <summary>
    ''' Offset Unit for order generations
    ''' </summary>
    <Guid("1ACCA586-258C-4517-8226-F582A83D6278")>
    Enum enuOffsetUnit
        ''' <summary>
        ''' Every value is explicit, so members can be reordered without renumbering.
        ''' enuOffsetUnitNone is the default 0.
        ''' </summary>
        enuOffsetUnitNone = 0
        enuOffsetUnitATR = 1
        enuOffsetUnitPercent = 2
        enuOffsetUnitPoints = 3
        enuOffsetVirtualLevel = 4
        enuOffsetUnitPip = 5
        enuOffsetUnitUnderlierATRs = 6
    End Enum
End Interface

''' <summary>
''' Its COM interface identifier is generated from the type name, so renaming it or its namespace
''' changes what COM clients see. OrderClass takes the same values as IOrder.OrderClass.
''' </summary>
Public Interface IOrderClassInfo
    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffsetAmount() As Single
    Property OptionRoll() As Integer
    Property OptionContract() As IOption
    Property QuantityPercent() As Single
    Property IsLong() As Boolean
    Property IsLeg() As Boolean

End Interface
