Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder"]/*' />
<Guid("2CD257C7-36CB-4DBB-A73A-1C283C4D01B0")> _
Public Interface IOrder
    Inherits IComparable

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOrder_Clone"]/*' />
    Function Clone() As IOrder

    'Our copyproperties method should do a deepcopy of the order copying all of the individual properties
    'from the passed order to ourself
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOrder_CopyProperties"]/*' />
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    'Persistance
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOrder_ToBinary"]/*' />
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOrder_FromBinary"]/*' />
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_AccountName"]/*' />
    Property AccountName() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Symbol"]/*' />
    Property Symbol() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Country"]/*' />
    Property Country() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Exchange"]/*' />
    Property Exchange() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_SymbolType"]/*' />
    Property SymbolType() As enuSymbolType

    ' these are set when the order is for an option symbol, and represent the underlyer data
    Property UnderlyerSymbol() As String
    ''' <summary>
    ''' With UnderlyerSymbol, these four identify the underlyer by the same symbol, country,
    ''' exchange and type key that Symbol, Country, Exchange and SymbolType use.
    ''' IOrderCollection.OrdersByUnderlyer matches on either key.
    ''' </summary>
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    ''' <summary>
    ''' This is an IOption, the same type as IOrderClassInfo.OptionContract. Setting this object
    ''' does not by itself fill the Underlyer fields through this interface.
    ''' </summary>
    Property OptionContract() As IOption

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Periodicity"]/*' />
    Property Periodicity() As enuPeriodicity
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Compression"]/*' />
    Property Compression() As Short

    ' This is the multiplier set in the symbol subscription database.
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_PriceFactor"]/*' />
    Property PriceFactor() As Double

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Margin"]/*' />
    Property Margin() As Double

    ' Flag if the order has been acknowledged
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Acknowledged"]/*' />
    Property Acknowledged() As Boolean
    ' Flag if the order has been submitted
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Submitted"]/*' />
    Property Submitted() As Boolean

    ' Current bar date when the fill is submitted
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_BarSubmittedDate"]/*' />
    Property BarSubmittedDate() As Date

    ' Future bar date when we obtain an execution. OTSession.AllowFuture() can get the future bar during live trading
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_BarExecutedDate"]/*' />
    Property BarExecutedDate() As Date

    ' Trading class of this order.
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_OrderClass"]/*' />
    Property OrderClass() As IOrder.enuOrderClass

    ' Trade type this order represents (Default = enuLong)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_OrderAction"]/*' />
    Property OrderAction() As IOrder.enuOrderAction

    ' If a order has been executed, return the execution date
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_ExecutionDate"]/*' />
    Property ExecutionDate() As Date

    ' Price at which this order will be executed
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_ExecutionPrice"]/*' />
    Property ExecutionPrice() As Double

    ' Fill, Reject, etc.
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Event"]/*' />
    Property OrderEvent() As IOrder.enuOrderEvent

    ' Date order was submitted
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_OrderDate"]/*' />
    Property OrderDate() As Date

    ' Order number returned from exchange
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_OrderNumber"]/*' />
    Property OrderNumber() As String

    ' OTOrder.enuOrderType
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_OrderType"]/*' />
    Property OrderType() As IOrder.enuOrderType

    ' Last quoted price at time of order.
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_LastPrice"]/*' />
    Property LastPrice() As Double

    ' Commission is the transaction cost
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Commission"]/*' />
    Property Commission() As Double

    ' Trail offset. Used for trail stops, highest high, lowest low
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_TrailOffset"]/*' />
    Property TrailOffset() As Double


    ' ------------ Offsets ---------------

    'Order Size 2 decimals
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Quantity"]/*' />
    Property Quantity() As Single

    ' Last fill quantity
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_QuantityFilledLast"]/*' />
    Property QuantityFilledLast() As Single

    ' Total quantity filled on order
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_QuantityFilled"]/*' />
    Property QuantityFilled() As Single

    ' Quantity remaining calculation
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_QuantityRemaining"]/*' />
    Property QuantityRemaining() As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_QuantityInPosition"]/*' />
    Property QuantityInPosition() As Single

    'flag denoting whether or not we can replace this order
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Replaceable"]/*' />
    Property Replaceable() As Boolean

    'Routing instruction
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Route"]/*' />
    Property Route() As String

    ' Fixed limit price. Only enuLimit type orders can have this value
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_LimitPrice"]/*' />
    Property LimitPrice() As Double
    ' Fixed stop price. Only enuStop type orders can have this value
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_StopPrice"]/*' />
    Property StopPrice() As Double

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_StopLossType"]/*' />
    Property StopLossType() As Boolean

    'Determines when the order transaction expires
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_TimeInForce"]/*' />
    Property TimeInForce() As IOrder.enuTimeInForce
    '
    ' DTM Transaction time limit. Specifies time exchange will execute order. Only
    ' used if enuOrderTimeLimit type is set
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_TimeLimit"]/*' />
    Property TimeLimit() As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_OrderAtTime"]/*' />
    Property OrderAtTime() As Date

    ' This token is set inside vendor plugings after execute order is called. This is a random string
    ' which identified the order within the vendor system. It can be NULL or EMPTY
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Token"]/*' />
    Property Token() As String


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOrder_Message"]/*' />
    Property Message() As String


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuOrderClass"]/*' />
    <Guid("8209F48E-1D2D-4890-8599-5B74292073D9")> _
    Enum enuOrderClass
        ''' <summary>
        ''' Implicit values run from enuStockFuture 0 to enuSpreadB 5, so a new OrderClass starts as
        ''' stock or future. IOrderClassInfo.OrderClass uses the same enum, and inserting a member
        ''' renumbers both.
        ''' </summary>
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuOrderEvent"]/*' />
    <Guid("AE1EFE7B-A6E0-4300-9C29-37495156DC8E")> _
    Enum enuOrderEvent
        ''' <summary>
        ''' Values run from enuOrderNotSubmitted 0 to enuOrderPendingCancel 15, and a new OrderEvent
        ''' starts at 0. The numbering is not a lifecycle order. enuOrderSubmitted is 14 and
        ''' enuOrderPendingCancel is 15, both after enuOrderCanceled 4, so test by member, never
        ''' with greater-than or less-than.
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
    End Enum

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuOrderAction"]/*' />
    <Guid("4FBDD3D2-BBDC-4554-98C1-FA128F529139")> _
    Enum enuOrderAction
        ''' <summary>
        ''' enuNoAction is 0 and is what a new OrderAction holds, so an unset action never reads as
        ''' enuBuy (1). enuSell is 2, enuSellShort 3 and enuCover 4.
        ''' </summary>
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuOrderType"]/*' />
    <Guid("9365EF27-1D11-482B-A8E9-E04C32D2444F")> _
    Enum enuOrderType
        ''' <summary>
        ''' There are 34 members, valued 0 (enuNoOrder) to 33 (enuBarOpen). A new OrderType starts
        ''' as enuNoOrder. Kinds are not grouped: enuLimit is 6, enuStopLimit 24 and enuLimitStop
        ''' 32. No numeric range stands for all limit or all stop types, so test by member.
        ''' </summary>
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

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuTimeInForce"]/*' />
    <Guid("ACB11A24-472F-485B-A980-E3EAC4D13336")> _
    Enum enuTimeInForce
        ''' <summary>
        ''' enuNone is 0, so a new TimeInForce carries no instruction. enuDay is 1, enuGTC 4 and
        ''' enuOPG 6.
        ''' </summary>
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuOffsetDirection"]/*' />
    <Guid("9A96F4B5-655B-4E8B-937C-819F4E5F8662")> _
    Enum enuOffsetDirection
        ''' <summary>
        ''' The blank lines only group members; numbering runs on. This group holds enuAboveClose 0
        ''' to enuBelowLow 3. Above and below members follow no fixed pattern (compare
        ''' enuAbovePriorFill 4 and enuBelowPriorFill 5), so direction has to be tested per member.
        ''' </summary>
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow

        ''' <summary>
        ''' Numbering continues at 4 here and ends with enuBelowLowPrior at 9.
        ''' </summary>
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior

        ''' <summary>
        ''' This continues at 10, with enuBelowOpen before enuAboveOpen at 11.
        ''' </summary>
        enuBelowOpen
        enuAboveOpen
    End Enum

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrder_enuOffsetUnit"]/*' />
    <Guid("C3137A80-9454-4B25-B0AE-FC5101090BC1")> _
    Enum enuOffsetUnit
        ''' <summary>
        ''' enuOffsetUnitNone is 0, the value of a new field. The comment and blank lines do not
        ''' reset numbering: ATR is 1, Percent 2, Points 3 and enuOffsetVirtualLevel 4.
        ''' </summary>
        enuOffsetUnitNone

        ' Trailing stop calculation
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints

        ' Triggers a virtual order when the selected field.
        enuOffsetVirtualLevel
    End Enum

End Interface
