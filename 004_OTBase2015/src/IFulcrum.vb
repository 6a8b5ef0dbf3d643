' Declares a fulcrum record: the symbol key, periodicity and compression, dates, two prices,
' cushion settings with upper and lower levels, and state, rule and condition enums nested in the
' interface. It inherits IComparable, so implementations must supply CompareTo and can be ordered
' by standard sorting. Initialize and Clone return IFulcrum, and CopyProperties takes another
' IFulcrum.
#Region " Interfaces "
<System.Runtime.InteropServices.Guid("30D6FACD-A7C3-407D-AA84-38C79F60F0FF")> _
Public Interface IFulcrum
    Inherits IComparable


    
    <System.Runtime.InteropServices.Guid("2257B3EF-C1DA-4347-8544-D73032F68A4F")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' Numbering starts at 1, so a State that was never assigned holds 0, which matches no
        ''' member.
        ''' </summary>
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    <System.Runtime.InteropServices.Guid("276A29F7-B47D-4A06-8FBC-339721E8C16C")> _
    Enum enuFulcrumTradeRule
        ''' <summary>
        ''' enuFulcrumTradeRule and enuFulcrumArmedRule have the same members at the same values (0
        ''' and 1) but are distinct types, so moving a value from one to the other needs a
        ''' conversion.
        ''' </summary>
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

    <System.Runtime.InteropServices.Guid("773E109D-34D7-485B-B2A7-4300A79D740E")> _
    Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

    <System.Runtime.InteropServices.Guid("3291725F-207B-45E1-AD79-59928C241343")> _
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' The implicit values are enuLong 0, enuShort 1 and enuBoth 2; both ArmedCondition and
        ''' TradeCondition use this enum.
        ''' </summary>
        enuLong
        enuShort
        enuBoth
    End Enum

    Function Initialize() As IFulcrum
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    Property FulcrumID() As Integer

    Property State() As enuFulcrumState

    Property AdjustPosition() As Boolean

    Property ATRPeriods() As Integer

    Property ArmedCondition() As enuFulcrumTradeCondition

    Property Broker() As String

#Region "Fulcrum Properties"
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
    ''' Each cushion pairs a Single amount with an IOrder.enuOffsetUnit. Its upper and lower levels
    ''' are separate writable properties, and this contract does not tie them to the amount or the
    ''' unit.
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

    Property AccountName() As String 'account that holds this fulcrum

    Property InitialQuantity() As Single

    Property TradePlan() As String
    Property ArmedRule() As enuFulcrumArmedRule
    Property TradeRule() As enuFulcrumTradeRule
    Property TradeCondition() As enuFulcrumTradeCondition
    Property ReActivateCount() As Integer

#End Region

    ''' <summary>
    ''' Active is read-only here and is declared apart from the writable State.
    ''' </summary>
    Readonly Property Active() As Boolean
    Property ArmWithinZone() As Boolean
End Interface


#End Region
