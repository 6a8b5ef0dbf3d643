' Describes a fulcrum on one symbol and timeframe. It holds two date/price pairs, a fulcrum level,
' trading and fulcrum cushions, arming and trade rules, and a lifecycle state. Account, quantity
' and trade plan fields sit beside the level data, so one object carries both the analysis setup
' and the trade it leads to. It inherits IComparable so fulcrums can be ordered. Clone and
' CopyProperties provide copying.
Imports System.Runtime.InteropServices

<Guid("2CF69EA7-8E11-4DA6-9643-D191C1C13631")> _
Public Interface IFulcrum
    Inherits System.IComparable

    ' Note: ICloneable has been removed due to COM interop problems

    ' Enums
    <Guid("051915C7-27CA-4A11-BC99-E1C47C19A495")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' Values start at 1, so a zero-initialized State holds none of these named states.
        ''' </summary>
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum
    <Guid("79B75703-B731-40DF-A547-46855614A6FF")> _
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' This one enum serves both ArmedCondition and TradeCondition.
        ''' </summary>
        enuLong = 0
        enuShort = 1
        enuBoth = 2
    End Enum
    <Guid("7847071A-5BE7-45CC-9B46-D3D7A695B588")> _
    Enum enuFulcrumTradeRule
        ''' <summary>
        ''' Rule members here mirror enuFulcrumArmedRule name for name and value for value.
        ''' </summary>
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum
    ''' <summary>
    ''' A distinct type from enuFulcrumTradeRule despite matching values, so moving a value between
    ''' ArmedRule and TradeRule is a conversion between enum types.
    ''' </summary>
    <Guid("7FF36642-4EC6-400A-981D-E0095DF38BAC")> _
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    ' Functions
    Function Initialize() As IFulcrum
    ''' <summary>
    ''' Clone returns a typed IFulcrum rather than Object, so callers need no cast.
    ''' </summary>
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    ''' <summary>
    ''' Integer identifier of the same kind that IFulcrumManager takes in EditFulcrum, DeleteFulcrum
    ''' and FulcrumLoaded.
    ''' </summary>
    Property FulcrumID() As Integer
    Property State() As enuFulcrumState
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
    Property Date1() As Date
    Property Date2() As Date
    Property DateActivated() As Date
    Property DateExpired() As Date
    Property DateLastAnalyzed() As Date
    Property Price1() As Single
    Property Price2() As Single
    Property TradingCushionActive() As Boolean
    ''' <summary>
    ''' Each cushion is a size plus an IOrder.enuOffsetUnit, with its own upper and lower levels for
    ''' trading and for the fulcrum.
    ''' </summary>
    Property TradingCushion() As Single
    Property TradingCushionUnit() As IOrder.enuOffsetUnit
    Property TradingUpperCushionLevel As Single
    Property TradingLowerCushionLevel As Single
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
    ''' Active is the only read-only member here, so it cannot be assigned the way State can.
    ''' </summary>
    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean

End Interface
