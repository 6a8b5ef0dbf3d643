' Declares the COM-visible contract for a fulcrum: a price level tied to one symbol and timeframe,
' with a state, cushion bands around the trading and fulcrum levels, and rules for arming and
' trading. The nested enums give the values that State, ArmedRule, TradeRule, TradeCondition and
' ArmedCondition hold. Because the interface inherits IComparable, every implementation must
' supply CompareTo, so fulcrums can be ordered. Clone, CopyProperties and Initialize all work in
' terms of IFulcrum, so copies stay behind this interface.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("6D2F0176-E3F9-46B8-BED8-66392DA5F040")> _
Public Interface IFulcrum
    Inherits IComparable

    ''' <summary>
    ''' The members are numbered 1 to 5 explicitly, so no member has the value 0, and a field that
    ''' was never assigned matches none of them.
    ''' </summary>
    <Guid("E4D8DD5A-990F-461F-A15D-AD6F49565E6D")> _
    Enum enuFulcrumState
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    ''' <summary>
    ''' The members have implicit values enuLong = 0, enuShort = 1 and enuBoth = 2. Both
    ''' TradeCondition and ArmedCondition use this type.
    ''' </summary>
    <Guid("99AAF182-9D98-454B-9898-9E98E5D80956")> _
    Enum enuFulcrumTradeCondition
        enuLong
        enuShort
        enuBoth
    End Enum

    ''' <summary>
    ''' enuFulcrumArmedRule declares the same two member names, but it is a separate type. Moving a
    ''' value from one enum to the other works only by its number (0 or 1), so the two enums must
    ''' keep their members in the same order.
    ''' </summary>
    <Guid("261DA555-17CA-49A0-82B2-3DF35ECA08E5")> _
    Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

    <Guid("7279CEFC-C2CC-41B9-AA9E-DB74B679B121")> _
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

    Function Initialize() As IFulcrum

    Function Clone() As IFulcrum

    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    Property FulcrumID() As Integer

    Property State() As enuFulcrumState

    Property AdjustPosition() As Boolean

    Property ATRPeriods() As Integer

    ''' <summary>
    ''' ArmedCondition is typed with the trade-condition enum, because no armed-condition enum
    ''' exists.
    ''' </summary>
    Property ArmedCondition() As enuFulcrumTradeCondition

    Property Broker() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property Periodicity() As enuPeriodicity

    Property Compression() As Short

    Property Date1() As DateTime

    Property Date2() As DateTime

    Property DateActivated() As DateTime

    Property DateExpired() As DateTime

    Property DateLastAnalyzed() As DateTime

    Property Price1() As Single

    Property Price2() As Single

    Property TradingCushionActive() As Boolean

    Property TradingCushion() As Single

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
    ''' Active is the only read-only member, so implementations must derive it rather than let
    ''' callers set it.
    ''' </summary>
    ReadOnly Property Active() As Boolean

    Property ArmWithinZone() As Boolean

End Interface
