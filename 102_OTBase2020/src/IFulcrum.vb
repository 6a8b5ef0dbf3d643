' Describes a fulcrum on one symbol and timeframe, built from two date/price points. It has a
' level, upper and lower cushion bands, rules for arming and trading, and a lifecycle state. It
' can be compared, cloned and filled from another fulcrum, and each nested enum has its own Guid
' for COM.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("5763F9F6-5C09-45F9-8314-E4AED71F6F40")>
Public Interface IFulcrum
    Inherits System.IComparable

#Region "Enums"


    ''' <summary>
    ''' State values start at 1, so a State of 0 matches no named member.
    ''' </summary>
    <Guid("A671B3D8-A582-402E-89C8-B7C5C88A44F9")>
    Enum enuFulcrumState
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    <Guid("03BA0766-A700-4C65-B496-7E00DC0CA309")>
    Enum enuFulcrumArmedRule
        ''' <summary>
        ''' The armed and trade rules use the same values, 0 and 1, but they are separate enum
        ''' types, so with Option Strict On one needs an explicit conversion to the other.
        ''' </summary>
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    <Guid("D00BCACE-EF22-4746-B00B-7931F680143D")>
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' With implicit numbering enuLong is 0, enuShort is 1 and enuBoth is 2; inserting a member
        ''' shifts every later value.
        ''' </summary>
        enuLong
        enuShort
        enuBoth
    End Enum

    <Guid("CCB673DC-1C68-4174-866E-B6DBB4A9A0F4")>
    Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

#End Region


#Region "Methods"

    Function Initialize() As IFulcrum
    ''' <summary>
    ''' Clone yields an IFulcrum, while CopyProperties fills this instance from oFulcrum; both work
    ''' on the interface, so any implementation can be the source.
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
    ''' ArmedCondition reuses enuFulcrumTradeCondition, the same type as TradeCondition; there is no
    ''' separate armed-condition enum.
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
    ''' <summary>
    ''' Both the trading and the fulcrum cushion units reuse IOrder.enuOffsetUnit rather than a
    ''' fulcrum-specific enum.
    ''' </summary>
    Property TradingCushionUnit() As IOrder.enuOffsetUnit

    ''' <summary>
    ''' It changes with each bar or as price crosses the level specified by the fulcrum line
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property TradingUpperCushionLevel() As Single
    ''' <summary>
    ''' It changes with each bar or as price crosses the level specified by the fulcrum line
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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
    ''' Active has no setter on this interface, unlike State and AlwaysActive, so callers cannot
    ''' assign it directly.
    ''' </summary>
    ReadOnly Property Active() As Boolean

    Property ArmWithinZone() As Boolean

#End Region

End Interface
