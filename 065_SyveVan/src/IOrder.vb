Imports System.Runtime.InteropServices
Imports System.IO


''' <summary>
''' The Guid fixes the COM identity. Inheriting IComparable means List(Of IOrder).Sort with no
''' comparer orders by the implementation's CompareTo.
''' </summary>
<Guid("501C0B4F-7FDE-4C8D-95E5-EA0177919FB1")>
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' Values are explicit but not grouped: the Open variants sit at 10 and 11, after the Prior
    ''' ones. Give new members the next free number.
    ''' </summary>
    <Guid("24080BF0-A73E-48D0-8D2D-0DD2E2E6791F")>
    Enum enuOffsetDirection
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
    End Enum

    <Guid("C983514E-92D4-4E8A-A7F2-0EE0CB9ACFBD")>
    Enum enuOffsetUnit
        enuOffsetUnitNone = 0 'default
        enuOffsetUnitATR = 1
        enuOffsetUnitPercent = 2
        enuOffsetUnitPoints = 3
        enuOffsetVirtualLevel = 4
    End Enum

    ''' <summary>
    ''' An unset enum field is 0, which here reads as enuNoAction rather than an error.
    ''' </summary>
    <Guid("E9C57712-FB52-49DB-A4CA-489B015CD45A")>
    Enum enuOrderAction
        enuNoAction = 0 'default
        enuBuy = 1
        enuSell = 2
        enuSellShort = 3
        enuCover = 4
    End Enum

    <Guid("F627EC8A-D08E-4A66-BABB-90A3D30C9A48")>
    Enum enuOrderClass
        ''' <summary>
        ''' Zero is enuStockFuture, so an OrderClass that was never set reads as stock or future,
        ''' not as unknown.
        ''' </summary>
        enuStockFuture = 0 'enumOrderTradeType.enumSTOCKFUTURE
        enuCall = 1 'enumOrderTradeType.enumCALL
        enuPut = 2 'enumOrderTradeType.enumPUT
        enuSpread = 3 'enumOrderTradeType.enumSPREAD
        enuSpreadA = 4 'enumOrderTradeType.enumSPREADA
        enuSpreadB = 5 'enumOrderTradeType.enumSPREADB
    End Enum

    'This equates to OrderStatusTypes in MasterDefines
    <Guid("5E4217E7-2FFA-438B-A34D-8711184CF7F2")>
    Enum enuOrderEvent
        ''' <summary>
        ''' Zero, the unset value, is enuOrderNotSubmitted. The numbers do not follow the lifecycle
        ''' (Live is 2, Submitted is 14), so never compare events with &lt; or &gt;.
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
        enuOrderStopped = 13 'Unmanaged stop order placed
        enuOrderSubmitted = 14
        enuOrderPendingCancel = 15
    End Enum

    'This equals to OrderTypes enum in MasterDefines
    <Guid("27ADFC68-1924-4577-950D-5514812D338F")>
    Enum enuOrderType
        ''' <summary>
        ''' Values run densely from 0 to 33. New types take 34 onward so existing numbers keep their
        ''' meaning.
        ''' </summary>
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
    End Enum

    <Guid("EEB1CFD6-507A-43E9-99BA-2C8FB925AD5D")>
    Enum enuTimeInForce
        ''' <summary>
        ''' Zero, the value of an unset field, means no time in force.
        ''' </summary>
        enuNone = 0 'default
        enuDay = 1
        enuDayNB = 2
        enuDayPlus = 3
        enuGTC = 4
        enuIOC = 5
        enuOPG = 6
    End Enum

    Function Clone() As IOrder
    ''' <summary>
    ''' CopyProperties fills an existing order from oOrderSource. Clone returns a separate IOrder.
    ''' </summary>
    Sub CopyProperties(ByVal oOrderSource As IOrder)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' BinaryReader has no field markers, so FromBinary must read the same fields, order and types
    ''' that ToBinary writes.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

    Property AccountName() As String     'System account name
    Property Symbol() As String          'Symbol of security
    Property Country() As String         '7 char string, can use spaces
    Property Exchange() As String        'string with 3 chars
    Property SymbolType() As enuSymbolType 'see Type enumSymbolTypes
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    Property OptionContract() As IOption

    Property Periodicity() As enuPeriodicity   'see Type enumPeriodicities
    Property Compression() As Short   'ie. 10 = every 10th bar
    ''' <summary>
    ''' Example: with a PriceFactor of 50, a price move of 2.00 is worth 100.00 per unit.
    ''' </summary>
    Property PriceFactor() As Double  'price times size of security, ie. Futures
    Property Margin() As Double       'Margin per contract
    ''' <summary>
    ''' Acknowledged and Submitted are separate flags from OrderEvent. Nothing in this contract
    ''' keeps them in step, so set all three together.
    ''' </summary>
    Property Acknowledged() As Boolean  'Order confirmed by trading server - OMN only
    Property Submitted() As Boolean     'Order submitted to trading server
    REM submitted.BarSubmittedDate - not used - use OrderDate
    Property BarSubmittedDate() As Date    'The daily trader bar the order was submitted
    Property BarExecutedDate() As Date     'Set to the date of the bar when the order was filled
    'This property is necessary for list annotating to work  for live trading and backtesting
    Property OrderClass() As enuOrderClass
    Property OrderAction() As enuOrderAction    'Buy,Sell
    REM executed.ExecutionDate - not used use OrderDate
    Property ExecutionDate() As Date    'Date order executed by exchange
    Property ExecutionPrice() As Double 'Price at which order was executed
    'statusType - OMN uses exactly the status enumeration listed
    Property OrderEvent() As enuOrderEvent
    REM entered.EnteredDate - not used use OrderDate
    Property OrderDate() As Date     'OMN user date entered or exchange executed date
    REM order.Token - a user token to copy orders
    REM order.OrderID - not used  OM assigns a unique ID as a token - defaulted to ""
    Property OrderNumber() As String     'Unique and immutable order identifier, such as OM assigned ID or
    '                                     OMN OrderNumber. no other module CAN overwrite
    REM order.Order_type  - not used use OrderType
    Property OrderType() As enuOrderType 'Limit, Stop, etc
    Property LastPrice() As Double    'Last trade price at point the order was created
    Property Commission() As Double   'Commission, if known, otherwise set to 0
    Property TrailOffset() As Double  'Used for trailing stops/limits - otherwise set to 0
    ''' <summary>
    ''' Quantities are Single, which holds whole numbers exactly only up to 16,777,216. For example,
    ''' 16,777,217 is stored as 16,777,216.
    ''' </summary>
    Property Quantity() As Single     'number of units
    Property QuantityFilledLast() As Single 'Quantity just filled (indefensible positions filled this way)
    Property QuantityFilled() As Single 'Total Filled
    Property QuantityRemaining() As Single 'Quantity yet to be filled
    Property QuantityInPosition() As Single 'Current quantity within a pending position
    Property Replaceable() As Boolean   'Replaceable with another order for this symbol for the same account
    Property Route() As String          '16 char string, OMN exchange through to the execution exchange
    Property LimitPrice() As Double     'One of several most important order pricing properties
    Property StopPrice() As Double      'One of several most important order pricing properties
    Property StopLossType() As Boolean  'Only VALID if the order is a Reverse order, otherwise ignored
    Property TimeInForce() As enuTimeInForce 'Good For The Day, Good Till Cancelled, etc
    Property TimeLimit() As Integer     'ALL exchange time constraints are limited to 2 hours - standard default
    Property OrderAtTime() As DateTime  'The date time at which this order should be entered by a broker
    Property Token() As String          'A traditional "token string" used for bracketting orders
    Property Message() As String

End Interface
