' Declares a COM-visible order record. Nested enums give offset directions and units, actions,
' classes, lifecycle events, order types and time-in-force. Properties carry the instrument and
' its underlyer, quantities, prices, timing and status, and a multi-leg section holds IMultiLeg
' objects. Orders can be cloned, copied, persisted with BinaryWriter and BinaryReader, and ordered
' through IComparable.
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<GuidAttribute("A0C02E0B-32F8-40F7-BD91-03B1EC085267")> _
Public Interface IOrder
    Inherits IComparable

#Region "Enums"

    <GuidAttribute("B5E01B50-A7BB-4EE2-B859-463866AE2758")> _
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
    End Enum

    <GuidAttribute("796D8DA3-3C7D-40D1-9E2A-1BBE2C52659C")> _
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        enuOffsetUnitPip
    End Enum

    <GuidAttribute("F72F99B6-5EB7-4B54-BD23-C889FCB68ABD")> _
    Enum enuOrderAction
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <GuidAttribute("CD4D8AB7-B3C7-439E-B5A6-A50A5E98B801")> _
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    <GuidAttribute("929BA654-CA6B-485E-9038-518076CEBFEE")> _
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

    <GuidAttribute("513E632D-3414-4E2F-87E6-BEEEDDAF16DA")> _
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

    <GuidAttribute("D99E60D5-8F92-4FF7-8AC8-1FF128D9B810")> _
    Enum enuTimeInForce

        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC 'good until cancel
        enuIOC 'immediate or cancel
        enuOPG 'at opening only

    End Enum

#End Region

#Region "Methods"

    Function Clone() As IOrder
    ''' <summary>
    ''' Returns nothing and takes the source order, so it acts on the receiving instance, while
    ''' Clone returns a new IOrder.
    ''' </summary>
    Sub CopyProperties(ByVal oOrderSource As IOrder)
    ''' <summary>
    ''' FromBinary must read fields in the same order ToBinary writes them.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#End Region


#Region "Properties"

    Property AccountName() As String

    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    ''' <summary>
    ''' Holds an IOption, so option orders carry the full contract identity rather than only a
    ''' symbol string.
    ''' </summary>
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
    ''' <summary>
    ''' Prices are Double while quantities below are Single.
    ''' </summary>
    Property ExecutionPrice() As Double

    Property OrderEvent() As enuOrderEvent


    Property OrderDate() As Date
    ''' <summary>
    ''' Points to another IOrder, so a chain of replacements can be followed through it.
    ''' </summary>
    Property OrderBeingReplaced() As IOrder

    Property OrderNumber() As String

    Property OrderType() As enuOrderType

    Property LastPrice() As Double
    Property Commission() As Double

    Property TrailOffset() As Double

    ''' <summary>
    ''' Single allows fractional quantities.
    ''' </summary>
    Property Quantity() As Single

    Property QuantityFilledLast() As Single
    ''' <summary>
    ''' Filled, remaining and in-position quantities are each settable on their own, and nothing in
    ''' the interface ties them to Quantity. Keeping them consistent falls to whoever sets them.
    ''' </summary>
    Property QuantityFilled() As Single
    Property QuantityRemaining() As Single
    Property QuantityInPosition() As Single

    Property Replaceable() As Boolean
    Property Route() As String

    Property LimitPrice() As Double
    Property StopPrice() As Double
    Property StopLossType() As Boolean

    Property TimeInForce() As enuTimeInForce

    ''' <summary>
    ''' TimeLimit is an Integer, while OrderAtTime is a Date.
    ''' </summary>
    Property TimeLimit() As Integer
    Property OrderAtTime() As Date

    Property Token() As String

    Property Message() As String

#End Region

#Region "Multi leg"


    Property MultiLeg() As Boolean
    ''' <summary>
    ''' MultiLeg, NumMultiLegs and MultiLegs are set independently, so the interface does not force
    ''' NumMultiLegs to equal MultiLegs.Count.
    ''' </summary>
    Property NumMultiLegs() As Integer

    ''' <summary>
    ''' A settable List, so callers can replace the whole list or edit the one they get back.
    ''' </summary>
    Property MultiLegs() As List(Of IMultiLeg)

    Property MultiLegDescription() As String

#End Region


End Interface
