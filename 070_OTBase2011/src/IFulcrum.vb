' Declares the COM-visible contract for a fulcrum object: levels, cushions, dates, rules, account
' details and a lifecycle state, plus the enums those properties use. Implementations must also
' provide IComparable.CompareTo, so that sorting by that method can order instances. Each nested
' enum carries its own Guid, which fixes its COM identity just as the interface Guid does.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports OTBase2011.IOrder

''' <summary>
''' The Guid fixes this interface's COM identity. Changing it breaks any COM client that is bound to
''' the current value.
''' </summary>
<Guid("B0054341-F5D9-4937-8BC0-D6E6F5190349")> _
Public Interface IFulcrum
    Inherits System.IComparable
    Function Initialize() As IFulcrum
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    Property FulcrumID() As Integer
    Property State() As enuFulcrumState
    Property AdjustPosition() As Boolean
    Property ATRPeriods() As Integer
    ''' <summary>
    ''' This uses the same enum type as TradeCondition, so the two properties accept the same three
    ''' values.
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
    Property TradingCushionUnit() As enuOffsetUnit
    Property TradingUpperCushionLevel() As Single
    Property TradingLowerCushionLevel() As Single
    Property FulcrumCushionActive() As Boolean
    Property FulcrumCushion() As Single
    Property FulcrumCushionUnit() As enuOffsetUnit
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
    ''' Active has no setter on this interface, so callers cannot assign it directly.
    ''' </summary>
    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean

    <Guid("CE1D3151-F85F-42C3-8F5B-0348EF251CE4")> _
    Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum
    <Guid("3E7BD7EC-1567-4712-B69D-91F7F154AA27")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' Numbering starts at 1, so an unassigned State field holds 0, which matches no named
        ''' member.
        ''' </summary>
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum
    <Guid("5AE6EB19-0F98-4151-BF57-34B789C9B1C0")> _
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum
    <Guid("29856775-2121-4A47-9ED2-7ABAE2125E33")> _
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' Implicit values are enuLong 0, enuShort 1 and enuBoth 2, so the default value 0 means
        ''' enuLong.
        ''' </summary>
        enuLong
        enuShort
        enuBoth
    End Enum
End Interface
