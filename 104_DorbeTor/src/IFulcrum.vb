' Describes one fulcrum: a level on a symbol and timeframe, with trading and fulcrum cushions and
' their upper and lower levels. It also carries arming and trade rules, a life-cycle state, dates
' for activation, expiry and last analysis, and the account, quantity and trade plan used. It
' inherits IComparable, so fulcrums can be ordered, while Clone and CopyProperties produce or fill
' copies.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("54358B51-1A37-4495-B76D-D79CD8DEDF0A")>
Public Interface IFulcrum
    Inherits IComparable

    ''' <summary>
    ''' Initialize returns an IFulcrum, so the call can be chained.
    ''' </summary>
    Function Initialize() As IFulcrum

    Function Clone() As IFulcrum

    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    ''' <summary>
    ''' FulcrumID is the integer key that IFulcrumManager uses in EditFulcrum, DeleteFulcrum and
    ''' FulcrumLoaded.
    ''' </summary>
    Property FulcrumID() As Integer

    Property State() As enuFulcrumState

    Property AdjustPosition() As Boolean

    Property ATRPeriods() As Integer

    ''' <summary>
    ''' ArmedCondition and TradeCondition share the enuFulcrumTradeCondition type, which allows
    ''' long, short or both.
    ''' </summary>
    Property ArmedCondition() As enuFulcrumTradeCondition

    Property Broker() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property Periodicity() As enuPeriodicity

    Property Compression() As Short

    Property Date1() As Date

    Property Date2() As Date

    Property DateActivated() As Date

    Property DateExpired() As Date

    Property DateLastAnalyzed() As Date

    Property Price1() As Single

    Property Price2() As Single

    Property TradingCushionActive() As Boolean

    Property TradingCushion() As Single

    ''' <summary>
    ''' Both cushion units use IOrder.enuOffsetUnit, the same unit type orders use for offsets.
    ''' </summary>
    Property TradingCushionUnit() As IOrder.enuOffsetUnit

    Property TradingUpperCushionLevel() As Single

    Property TradingLowerCushionLevel() As Single

    Property FulcrumCushionActive() As Boolean

    Property FulcrumCushion() As Single

    Property FulcrumCushionUnit() As IOrder.enuOffsetUnit

    Property FulcrumUpperCushionLevel() As Single

    Property FulcrumLowerCushionLevel() As Single

    Property FulcrumLevel() As Single

    Property RespectSignalDirection() As Boolean

    Property AlwaysActive() As Boolean

    Property PeriodsActive() As Integer

    Property PeriodsRemaining() As Integer

    Property AccountName() As String

    Property InitialQuantity() As Single

    Property TradePlan() As String

    Property ArmedRule() As enuFulcrumArmedRule

    Property TradeRule() As enuFulcrumTradeRule

    Property TradeCondition() As enuFulcrumTradeCondition

    Property ReActivateCount() As Integer

    ''' <summary>
    ''' Active is the only read-only member; every other property here can also be set.
    ''' </summary>
    ReadOnly Property Active() As Boolean

    Property ArmWithinZone() As Boolean

    <Guid("6FB3B20E-74F3-4775-9694-AF18FA25E643")>
    Enum enuFulcrumState
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    <Guid("C265C1A7-5571-44AE-B303-38A8063A7D47")>
    Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    <Guid("C3C5ECC5-88F7-4230-AEE0-89CC299E7CDF")>
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    <Guid("789F891E-2C11-416F-AB6A-CBE460AB5174")>
    Enum enuFulcrumTradeCondition
        enuLong = 0
        enuShort = 1
        enuBoth = 2
    End Enum

End Interface
