' Declares the COM-visible contract for one order, together with the enumerations its fields use.
' It holds the instrument and underlyer, option contract, timing, prices, quantities, lifecycle
' event, order type, time in force and optional multi-leg detail. Orders are copied with Clone or
' CopyProperties, persisted through a ToBinary/FromBinary pair, and ordered through the inherited
' non-generic IComparable. IOrderClassInfo, IOrderSupport and IPosition refer to these
' enumerations as IOrder.enuX.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("65C62519-8B51-478A-B9F9-676F8DBFA780")>
Public Interface IOrder
    Inherits System.IComparable

    ''' <summary>
    ''' None of these enums set explicit values, so each member equals its zero-based position. Here
    ''' that runs from enuAboveClose = 0 to enuBelowFairValue = 14.
    ''' </summary>
    <Guid("82E2BE42-AB4C-4EA9-A99A-7159CD8B5C15")>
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

    <Guid("A5BFEBA3-CC9C-4B5A-AB16-3033BF6C9EA8")>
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
    ''' enuNoAction = 0, so a zero-initialized field of this type reads as no action.
    ''' </summary>
    <Guid("87183623-00CB-4FF9-ABF2-6678273D89A4")>
    Enum enuOrderAction
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <Guid("FA4265DE-224A-4C18-B76D-5B0B198140AC")>
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    ''' <summary>
    ''' There are 17 members, from enuOrderNotSubmitted = 0 to enuOrderExpired = 16. The numbers
    ''' follow declaration order, so enuOrderSubmitted = 14 is larger than enuOrderLive = 2.
    ''' </summary>
    <Guid("CC25522A-F7D3-4C15-91F2-1DE49C022F1B")>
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

    ''' <summary>
    ''' There are 35 members numbered 0 to 34. enuNoOrder = 0 is what a zero-initialized field
    ''' holds, and enuNextDayMOC = 34.
    ''' </summary>
    <Guid("DBF7B674-71A3-4752-8B55-A8927B7B4781")>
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

    ''' <summary>
    ''' The values run from enuNone = 0 and enuDay = 1 up to enuOPG = 6.
    ''' </summary>
    <Guid("8B1F5B15-0C9C-433D-BE35-1F99DFE8EFDF")>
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
    ''' Clone returns a new IOrder, while CopyProperties writes another order's values into this
    ''' existing one.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' BinaryWriter and BinaryReader store no field names, so FromBinary has to read values in the
    ''' same order and types that ToBinary writes them.
    ''' </summary>
    Overloads Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Overloads Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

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

    ' Execution data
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
    ''' The quantities are Single, so fractional amounts can be represented, and repeated sums can
    ''' carry rounding error.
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

    Property MultiLeg() As Boolean
    Property NumMultiLegs() As Integer
    Property MultiLegs() As List(Of IMultiLeg)
    Property MultiLegDescription() As String
End Interface
