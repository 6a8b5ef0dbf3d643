' Defines the COM-visible contract for a fulcrum object. It holds two dated price points, cushion
' sizes with their units and their upper and lower levels, a fulcrum level, activity counters, and
' the rules and conditions for arming and trading. State takes the enuFulcrumState values, and
' Active has no setter. Initialize and Clone both return IFulcrum, so calls can be chained, while
' CopyProperties fills an instance that already exists. Inheriting IComparable lets fulcrums be
' sorted.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity, so changing it breaks callers bound to the existing interface
''' ID.
''' </summary>
<Guid("4004F768-ACC8-4AA5-8057-D21CC7EF4465")> _
Public Interface IFulcrum
    Inherits IComparable
    #Region "enumerations"
    <Guid("F51CFF5F-AC8D-4218-A72D-8553D08E3496")> _
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' The members take 0, 1 and 2 in declared order, so a stored number maps back by position.
        ''' </summary>
        enuLong = 0
        enuShort    'Broker Comm depends on this order
        enuBoth
    End Enum
    <Guid("252F244C-7EE5-42D2-B1CF-F9810357D5C8")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' States start at 1 and run to enuExpired = 5, so an unset field of this type holds 0,
        ''' which matches no named state.
        ''' </summary>
        enuActive = 1
        enuArmed
        enuFired
        enuInTrade
        enuExpired
    End Enum
    <Guid("43BB1A5F-16EA-4A5D-BC03-39BAB1B6DA27")> _
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel
    End Enum
    <Guid("B29568F8-AB38-4AF3-A0D5-68D7CD7DA40E")> _
    Enum enuFulcrumTradeRule
        ''' <summary>
        ''' This has the same names and values as enuFulcrumArmedRule but is a separate type, so
        ''' converting between them needs an explicit conversion when Option Strict is on.
        ''' </summary>
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel
    End Enum
    #End Region

    'Initialize default settings
    Function Initialize() As IFulcrum

    'Copy Properties
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    'Add / Modify properties
    Property FulcrumID() As Integer
    Property State() As IFulcrum.enuFulcrumState
    Property AdjustPosition() As Boolean
    Property ATRPeriods() As Integer
    Property ArmedCondition() As enuFulcrumTradeCondition
    Property Broker() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Date1() As Date    'Date of P1
    Property Date2() As Date    'Date of P2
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

    'TradePlanAdvanced
    Property TradePlan() As String
    Property ArmedRule() As enuFulcrumArmedRule
    Property TradeRule() As enuFulcrumTradeRule
    Property TradeCondition() As enuFulcrumTradeCondition
    Property ReActivateCount() As Integer

    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean
End Interface
