' Declares the contract for a single trading order: its account and instrument, underlying
' instrument, option contract, prices, quantities, lifecycle flags and multi-leg details, plus the
' nested enumerations those properties take their values from. Clone and CopyProperties duplicate
' an order's values, and ToBinary and FromBinary carry them through a byte stream. Inheriting
' IComparable lets a List(Of IOrder) be sorted with the default comparer. The interface ties none
' of its properties together, so each implementation must keep related values, such as the
' quantity fields, consistent.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' The fixed GUID keeps the interface's COM identity stable across builds.
''' </summary>
<Guid("CF597F4D-1ABD-47AA-B989-BD90A307CBF9")>
Public Interface IOrder
    Inherits IComparable


#Region " Structs "
    <Guid("BF354329-C30D-42AC-928E-1EBC1B43605B")>
    Enum enuOrderAction
        ''' <summary>
        ''' Members take implicit values from 0 upward, so enuNoAction is 0 and is what any unset
        ''' field of this type holds; inserting a member in the middle shifts the values of every
        ''' later one.
        ''' </summary>
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <Guid("8D5C2DCB-978C-4B3B-B3FC-8FF7056A90D0")>
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    <Guid("9450AA27-138F-4109-9B1C-4377A222AE5F")>
    Enum enuOrderEvent
        ''' <summary>
        ''' Values are positional, not grouped: enuOrderAcknowleged is 1 but enuOrderSubmitted is
        ''' 14, so less-than or greater-than comparisons on these values cannot stand in for tests
        ''' against the named states.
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

    <Guid("201B59B8-87C6-406D-AAFA-2FC5B13EE6A3")>
    Enum enuOrderType
        ''' <summary>
        ''' enuNoOrder is 0, so an order whose type was never set reads as enuNoOrder; enuLimit is 6
        ''' and enuMarket is 11, and adding new members after enuNextDayMOC (34) leaves every
        ''' existing value unchanged.
        ''' </summary>
        enuNoOrder
        enuAON                      ' All or None
        enuCondOrdLimit
        enuCondOrdMarket
        enuDiscretionary
        enuHidden
        enuLimit
        enuLimitClose               '   Tokyo
        enuLimitOpen                '   Tokyo
        enuLimitTrail
        enuLimitTTO                 '   Interactive
        enuMarket
        enuMarketClose              '   Tokyo
        enuMarketOpen               '   Tokyo
        enuMarketTrail
        enuMarketTTO                '   Interactive
        enuNormal
        enuNOW
        enuPartial
        enuPNP
        enuReserve
        enuReserveDisc              '   Tokyo
        enuReserveTTO               '   Interactive
        enuReservePEG
        enuStopLimit
        enuStopMarket
        enuStopTTO                  '   Interactive 
        enuStopLimitTTO             '   Interactive 
        enuStopTrail
        enuThru                     '   Interactive
        enuTrailingStop             '   Interguide
        enuTTOOrder                 '   Interactive
        enuLimitStop                '   LimitStop for XMSCN
        enuBarOpen                  '   BarOpen for XMSCN
        enuNextDayMOC
    End Enum

    <Guid("211D46BE-C1D6-4D60-807A-A2AB54CA75CE")>
    Enum enuTimeInForce
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    <Guid("6CAA669A-A256-4320-864F-FCC1566B7C1A")>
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

    <Guid("B5E16B18-425D-4E81-BFA4-D90BF6490BDD")>
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        enuOffsetUnitPip
        enuOffsetUnitUnderlierATRs
    End Enum
#End Region

#Region " Methods "
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' BinaryWriter output carries no field names, so FromBinary must read values in exactly the
    ''' order and types ToBinary wrote them; adding a property to one side but not the other
    ''' misaligns every later read.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
#End Region

#Region " Properties "
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    '   Option Contract Data
    '   ======================================================================================================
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
    ''' Each quantity is a Single with its own setter, and nothing here derives QuantityRemaining or
    ''' QuantityFilled from Quantity, so code that changes one must update the others itself.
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

    '   Multi-Leg Orders
    '   ====================================================================================================
    Property MultiLeg() As Boolean
    ''' <summary>
    ''' NumMultiLegs has its own setter apart from the MultiLegs list, so it can disagree with
    ''' MultiLegs.Count unless callers keep both in step.
    ''' </summary>
    Property NumMultiLegs() As Integer
    Property MultiLegs() As List(Of IMultiLeg)
    Property MultiLegDescription() As String
#End Region
End Interface
