Imports System.Runtime.InteropServices

''' <summary>
''' Inherits IComparable, so fulcrums can be sorted. CompareTo in the implementation defines that
''' order.
''' </summary>
<GuidAttribute("CF038533-673D-4969-8E13-532CFF98D268")> _
Public Interface IFulcrum
    Inherits IComparable

#Region "Enums"
    <GuidAttribute("D3B8F0A7-5F88-47B0-A7A2-D326C77F91D5")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' States start at 1, so a zero-initialized value matches no member and is never a valid
        ''' state.
        ''' </summary>
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    <GuidAttribute("F092E4B9-E070-4FE8-9622-3ED84BED5B1B")> _
    Enum enuFulcrumArmedRule
        ''' <summary>
        ''' Same members and values as enuFulcrumTradeRule, but the two are separate types. Keep the
        ''' values in step if either changes.
        ''' </summary>
        enuLastTradeCrossesLevel = 0    ' if last price crosses Fulcrum level (uses TickQueue)
        enuBarClosesThruLevel = 1       ' if a DP bar closes thru Fulcrum level
    End Enum

    <GuidAttribute("764C353F-403A-4D5B-BFC7-68DB2996F9EC")> _
    Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel = 0    ' if last price crosses Fulcrum level (uses TickQueue)
        enuBarClosesThruLevel = 1       ' if a DP bar closes thru Fulcrum level
    End Enum

    <GuidAttribute("210DC14D-A903-4292-A8CB-131AA4BEF1A3")> _
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' enuBoth covers long and short together, so code testing only enuLong or only enuShort
        ''' misses it.
        ''' </summary>
        enuLong = 0
        enuShort = 1
        enuBoth = 2
    End Enum

#End Region

#Region "Methods"

    Function Initialize() As IFulcrum

    ''' <summary>
    ''' Clone returns an IFulcrum. CopyProperties takes its source as an argument.
    ''' </summary>
    Function Clone() As IFulcrum

    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

#End Region

#Region "Properties"

    Property FulcrumID() As Integer
    Property State() As enuFulcrumState
    Property AdjustPosition() As Boolean
    Property ATRPeriods() As Integer
    ''' <summary>
    ''' Uses enuFulcrumTradeCondition, the same type as TradeCondition. There is no separate
    ''' armed-condition enum.
    ''' </summary>
    Property ArmedCondition() As enuFulcrumTradeCondition

    Property Broker() As String

    Property Symbol() As String           ' symbol and country can define security
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Date1() As Date    'Level 1, depending on the state of fulcrum represents: either Fulcrum date,Armed time , Fired time, Trade order time, close time, etc..
    Property Date2() As Date    'Level 2, depending on the state of fulcrum represents: either last analysis time, Armed time , Fired time, Trade order time, close time, etc..
    Property DateActivated() As Date
    Property DateExpired() As Date
    Property DateLastAnalyzed() As Date

    Property Price1() As Single 'Fulcrum Level BUY
    Property Price2() As Single 'Fulcrum Level SELL
    Property TradingCushionActive() As Boolean
    Property TradingCushion() As Single
    ''' <summary>
    ''' Unit for TradingCushion, taken from IOrder.enuOffsetUnit. Read the cushion and its unit
    ''' together.
    ''' </summary>
    Property TradingCushionUnit() As IOrder.enuOffsetUnit
    Property TradingUpperCushionLevel() As Single 'Fulcrum Level BUY, hold, used to calculate and store upper trading cushion
    Property TradingLowerCushionLevel() As Single 'Fulcrum Level SELL, hold, used to calculate and store lower trading cushion

    Property FulcrumCushionActive() As Boolean
    Property FulcrumCushion() As Single	'STORED Cushion value
    Property FulcrumCushionUnit() As IOrder.enuOffsetUnit	'STORED Cushion unit 
    Property FulcrumUpperCushionLevel() As Single 'Fulcrum Level BUY, hold, used to calculate and store upper fulcrum cushion
    Property FulcrumLowerCushionLevel() As Single 'Fulcrum Level SELL, hold, used to calculate and store lower fulcrum cushion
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

#End Region

End Interface
