Imports System
Imports System.IO
Imports Microsoft.VisualBasic

''' <summary>
''' Inherits IComparable, so implementations must supply CompareTo(Object). As with the other
''' Guid-tagged interfaces, keep this Guid and the member order stable for COM clients.
''' </summary>
<System.Runtime.InteropServices.Guid("22DCFC5D-ECB6-487C-9651-ADF16296E76E")> _
Public Interface IOrder
    Inherits IComparable

#Region "NESTED and ENUM TYPES"


    ''' <summary>
    ''' enuNoAction is 0, so an order whose action was never set reads as no action.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("C92C8EE5-A33B-4222-B872-2618F09A5F0D")> _
    Enum enuOrderAction
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    ''' <summary>
    ''' enuStockFuture is 0, so an unset OrderClass reads as stock or future rather than as an
    ''' option or spread.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("C7812B54-1E93-4128-9C75-1559C37F46EF")> _
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    ''' <summary>
    ''' Values run from enuNoOrder = 0 to enuBarOpen = 33. Inserting a member renumbers every member
    ''' after it, so any stored number would map to a different order type.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("7921DF8A-D51D-44D4-8C71-185537CA0B23")> _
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
    End Enum

    ''' <summary>
    ''' enuNone is 0, the value of an unset TimeInForce.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("654DC32A-FDD2-4C4F-AA34-3986FA1388A7")> _
    Enum enuTimeInForce
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    ''' <summary>
    ''' This enum has no none member, so an unset direction is enuAboveClose, value 0.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("F18A9859-E2C7-49B3-8AC0-1D60D54682D4")> _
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
    End Enum

    ''' <summary>
    ''' enuOffsetUnitNone is 0, so an unset unit means no offset.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("6EA06468-9BF7-4714-B530-195C4844B4B9")> _
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
    End Enum

    ''' <summary>
    ''' Numeric order is not lifecycle order: enuOrderSubmitted is 14 while enuOrderExecuted is 3.
    ''' Progress therefore cannot be tested with &lt; or &gt;; compare against specific members
    ''' instead.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("56EF535B-1BF0-4936-9798-94C9DC18D874")> _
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
    End Enum
#End Region

    Function Clone() As IOrder
    ''' <summary>
    ''' CopyProperties overwrites this instance from oOrderSource, whereas Clone returns a separate
    ''' instance.
    ''' </summary>
    Sub CopyProperties(ByVal oOrderSource As IOrder)

#Region "Serialization"

    ''' <summary>
    ''' FromBinary must read the same fields, in the same order and types, that ToBinary writes, or
    ''' every later field is misread.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

#End Region

    ' Account Specifications
    ' Account Name used with this trade
    Property AccountName() As String

    ' Security Specifications
    ' Symbol (required for stocks and options)
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    ' Underlyer Symbol
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    ' Option Contract 
    Property OptionContract() As IOption
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property PriceFactor() As Double
    Property Margin() As Double

    Property Acknowledged() As Boolean
    Property Submitted() As Boolean

    ' Date when order is submitted; and actual date of fill (if follow-up is needed for order management purposes).
    ' NOTE: These dates serve for informational purposes only and the system does NOT
    ' use these dates to determine whether a sub-order should or shouldn’t be submitted
    ' to the broker.
    Property BarSubmittedDate() As Date
    Property BarExecutedDate() As Date

    ' Order Class (stock, option, spread)
    Property OrderClass() As enuOrderClass

    ' Action to be taken (Buy, Sell, etc)
    Property OrderAction() As enuOrderAction

    ' Actual Execution Date/Price
    Property ExecutionDate() As Date
    Property ExecutionPrice() As Double

    ' Order Status/Information
    Property OrderEvent() As enuOrderEvent
    Property OrderDate() As Date
    Property OrderNumber() As String

    ' Type of order (limit, market, close etc.)
    Property OrderType() As enuOrderType

    ' Latest price seen by system.
    Property LastPrice() As Double

    ' Commission Order Execution
    Property Commission() As Double

    ' Offset default for trailing limit or stop order
    Property TrailOffset() As Double

    ''' <summary>
    ''' Quantity is Single, so fractional amounts fit, but whole counts above 16,777,216 are not all
    ''' stored exactly. The same applies to the filled and remaining quantities below.
    ''' </summary>
    Property Quantity() As Single

    ' Quantity most recently filled by the broker.
    Property QuantityFilledLast() As Single

    ' Cumulative quantity filled by the broker, but not necessarily imported into the system yet.
    Property QuantityFilled() As Single

    Property QuantityRemaining() As Single

    ' Quantity currently in position (if sell/cover, then number of stocks/contracts left after sell/cover).
    Property QuantityInPosition() As Single

    ' Is order allowed to be replaceable?
    Property Replaceable() As Boolean

    'Routing code assigned.  Default "" will default to optrader.
    Property Route() As String

    'The limit price as defined by the user; do not base your trading decission on this value
    'as it needs to overwritten if scaling in/out is used.
    Property LimitPrice() As Double

    ' The stop price as defined by the user; do not base your trading decission on this value
    ' as it needs to overwritten if scaling in/out is used.
    Property StopPrice() As Double

    'TRUE=Stop Loss Order False=Break Out Order
    Property StopLossType() As Boolean

    ' Time in force.
    Property TimeInForce() As enuTimeInForce

    'Time limit in minutes (0=max order time is determined from the broker, -1=good for current bar only).
    Property TimeLimit() As Integer

    'Order time for backtesting.
    Property OrderAtTime() As Date

    'Order token (for Virtual trader to be able to identify order).
    Property Token() As String

    'Order message (if order fails then OT puts the message (Reject reason into the message.
    Property Message() As String

End Interface
