' Defines a COM-visible fulcrum: one symbol's identity, two date-price anchor points, cushion
' settings around the fulcrum and trading levels, the rules and direction for arming and trading,
' activity periods, and a lifecycle state. Inheriting IComparable lets fulcrums be ordered, for
' example when sorted. Clone and CopyProperties are the two ways to duplicate settings: the first
' yields a new object and the second fills an existing one from another fulcrum.
Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Secret interface between OTBase and FulcrumEditor2
''' </summary>

<Guid("3FB41A7E-CC39-4F30-9F65-FC82C2685D70")> Public Interface IFulcrum
    Inherits IComparable

    ''' <summary>
    ''' The armed-rule and trade-rule enums have identical member names but are distinct types.
    ''' Their members are unnumbered, so each runs 0 then 1 in declared order.
    ''' </summary>
    <Guid("CC5A6166-16C1-4770-BB01-EFF1FC9944F5")> Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum
    <Guid("CB655184-F472-4E3E-98D1-B885E749A23D")> Enum enuFulcrumTradeCondition
        enuLong
        enuShort
        enuBoth
    End Enum
    <Guid("0E12F535-2C18-4DAB-9D70-F1A0BD064DC5")> Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum
    ''' <summary>
    ''' States are numbered explicitly from 1, so a value of 0, such as an unset field, matches no
    ''' named state.
    ''' </summary>
    <Guid("3B2DCE14-29DC-4767-8F71-F06F2BDFB65C")> Enum enuFulcrumState
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum
    Function Initialize() As IFulcrum
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As SyveVan.IFulcrum)
    Property FulcrumID() As Integer
    Property State() As enuFulcrumState
    Property AdjustPosition() As Boolean
    Property ATRPeriods() As Integer
    ''' <summary>
    ''' ArmedCondition reuses the trade-condition enum, so arming is limited to Long, Short or Both.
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
    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean

End Interface
