' Declares, under a fixed GUID, the contract for a single order: instrument and underlyer
' identity, action, type, time in force, prices, quantities and lifecycle state. Its nested enums
' supply the codes those properties take, and IOrderSupport and IRoute reuse them through the
' IOrder prefix when they check what is allowed. Clone, CopyProperties, ToBinary and FromBinary
' duplicate an order or carry it through a stream.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes the interface's COM identity, so changing it breaks clients bound to the old one.
''' Inheriting IComparable makes each implementation supply CompareTo(Object), which lets a List(Of
''' IOrder) sort with its default comparer.
''' </summary>
<Guid("9522E4DA-15B4-4A49-B0E3-DA6A1A1B5B18")>
Public Interface IOrder
    Inherits System.IComparable

    ''' <summary>
    ''' No enum here assigns explicit values, so members count up from 0 in declaration order:
    ''' enuNoAction is 0 and enuCover is 4. Inserting or reordering a member renumbers every later
    ''' one.
    ''' </summary>
    <Guid("BB276458-F582-4383-911A-D73B7AF47E17")> Enum enuOrderAction
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <Guid("62A77568-F8AE-43ee-A00F-2AA1FABE6724")> Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
    End Enum

    ''' <summary>
    ''' enuNoOrder is 0, the value an unassigned enuOrderType variable holds; enuBarOpen is 33, and
    ''' appending after it keeps every existing number.
    ''' </summary>
    <Guid("AEF7EA5D-0A69-4942-94EC-66E8257007AA")> Enum enuOrderType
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

    <Guid("87C9481E-911C-46DF-A0BC-651C87ED8006")> Enum enuTimeInForce
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    <Guid("AD7271FF-C1A7-4CA0-B6E3-1E9BF1D757A1")> Enum enuOrderEvent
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
    End Enum

    <Guid("F41E2A7E-2DF4-4EEA-9C99-BA436714F0A0")> Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
    End Enum

    <Guid("BB23A7C2-5C5A-4F68-A89A-60A622AB8843")> Enum enuOffsetDirection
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


    Function Clone() As IOrder
    Sub CopyProperties(oOrderSource As IOrder)
    ''' <summary>
    ''' BinaryReader data carries no field tags, so FromBinary must read the same fields, in the
    ''' same order and types, that ToBinary writes; a property persisted by one needs matching
    ''' handling at the same point in the other.
    ''' </summary>
    Sub ToBinary(oWriter As BinaryWriter)
    Sub FromBinary(oReader As BinaryReader)

    Property AccountName As String
    Property Symbol As String
    Property Country As String
    Property Exchange As String
    Property SymbolType As enuSymbolType
    Property UnderlyerSymbol As String
    Property UnderlyerCountry As String
    Property UnderlyerExchange As String
    Property UnderlyerSymbolType As enuSymbolType
    Property OptionContract As IOption

    Property Periodicity As enuPeriodicity
    Property Compression As Short
    Property PriceFactor As Double
    Property Margin As Double
    Property Acknowledged As Boolean
    Property Submitted As Boolean
    Property BarSubmittedDate As Date
    Property BarExecutedDate As Date
    Property OrderClass As enuOrderClass
    Property OrderAction As enuOrderAction
    Property ExecutionDate As Date
    Property ExecutionPrice As Double
    Property OrderEvent As enuOrderEvent
    Property OrderDate As Date
    Property OrderNumber As String
    Property OrderType As enuOrderType
    Property LastPrice As Double
    Property Commission As Double
    Property TrailOffset As Double
    Property Quantity As Single
    Property QuantityFilledLast As Single 'since last processed
    Property QuantityFilled As Single
    Property QuantityRemaining As Single
    Property QuantityInPosition As Single
    Property Replaceable As Boolean

    Property Route As String
    Property LimitPrice As Double
    Property StopPrice As Double
    Property StopLossType As Boolean

    Property TimeInForce As enuTimeInForce
    Property TimeLimit As Integer
    Property OrderAtTime As Date
    Property Token As String
    Property Message As String

End Interface
