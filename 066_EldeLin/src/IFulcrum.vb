' Declares the COM-visible contract for a fulcrum object and the enums its properties use; it
' holds no logic itself. Each implementation supplies the properties, Initialize, Clone and
' CopyProperties, plus the CompareTo ordering required by IComparable.
Imports System.Runtime.InteropServices
Imports OSDAO

''' <summary>
''' Inherits IComparable, so fulcrums can be sorted. The ordering is whatever the implementation's
''' CompareTo defines.
''' </summary>
<Guid("8EC7E1DE-57C9-481A-BD18-F88A61A37C0E")> _
Public Interface IFulcrum
    Inherits IComparable

    Function Initialize() As IFulcrum
    ''' <summary>
    ''' Clone returns a new instance. CopyProperties overwrites this instance from another one.
    ''' </summary>
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    Property FulcrumID() As Integer
    Property State() As enuFulcrumState
    Property AdjustPosition() As Boolean
    Property ATRPeriods() As Integer
    ''' <summary>
    ''' ArmedCondition and TradeCondition share enuFulcrumTradeCondition, so both are limited to
    ''' long, short or both.
    ''' </summary>
    Property ArmedCondition() As enuFulcrumTradeCondition
    Property Broker() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    ''' <summary>
    ''' Compression is an Int16, so it cannot exceed 32767.
    ''' </summary>
    Property Compression() As Int16
    Property Date1() As DateTime
    Property Date2() As DateTime
    Property DateActivated() As DateTime
    Property DateExpired() As DateTime
    Property DateLastAnalyzed() As DateTime

    Property Price1() As Single
    Property Price2() As Single
    Property TradingCushionActive() As Boolean
    Property TradingCushion() As Single
    ''' <summary>
    ''' Both cushion units reuse IOrder.enuOffsetUnit, so cushions and order offsets take the same
    ''' unit values.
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
    ''' <summary>
    ''' enuFulcrumArmedRule and enuFulcrumTradeRule are distinct types whose members have matching
    ''' names and values (enuBarClosesThruLevel is 1 in both), so converting one to the other
    ''' through Integer keeps the meaning.
    ''' </summary>
    Property ArmedRule() As enuFulcrumArmedRule
    Property TradeRule() As enuFulcrumTradeRule
    Property TradeCondition() As enuFulcrumTradeCondition
    Property ReActivateCount() As Integer
    ''' <summary>
    ''' Read-only, unlike State, so it cannot be set directly.
    ''' </summary>
    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean

    <Guid("AA5438BC-A050-4283-A7BD-51178B440B47")> _
    Enum enuFulcrumArmedRule As Integer
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    <Guid("12BD2EC2-5D17-4D16-8FA4-A001E0AF4FF0")> _
    Enum enuFulcrumState As Integer
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    <Guid("8743A5EB-94D4-4C39-BF91-9E672EEC35D9")> _
    Enum enuFulcrumTradeCondition As Integer
        enuLong = 0
        enuShort = 1
        enuBoth = 2
    End Enum

    <Guid("1DB8CD56-5080-46C2-BFF6-C8D5CE9B211D")> _
    Enum enuFulcrumTradeRule As Integer
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

End Interface
