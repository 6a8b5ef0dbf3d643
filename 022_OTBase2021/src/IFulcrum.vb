Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes this interface's COM identity. COM clients bind to members by declaration
''' order, so new members belong at the end and existing ones must not move.
''' </summary>
<GuidAttribute("85F3AA5A-B1F0-4590-9E31-FC625FF9D840")> _
Public Interface IFulcrum
    Inherits System.IComparable


    ' Method to Create an empty Fulcrum instance
    Function Initialize() As IFulcrum

    ''' <summary>
    ''' Clone gives back an IFulcrum, while CopyProperties fills an existing instance from
    ''' another one.
    ''' </summary>
    Function Clone() As IFulcrum

    Sub CopyProperties(ByVal oFulcrum As IFulcrum)

    ' Enumeration for Fulcrum Trade Rule
    <GuidAttribute("D1E86489-4A66-47C7-BD6B-65CE67F0093A")> _
    Enum enuFulcrumTradeRule
        ''' <summary>
        ''' These explicit values are what a stored or marshalled rule holds, so renumbering
        ''' changes the meaning of saved data.
        ''' </summary>
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    ' Enumeration for Fulcrum Armed Rule
    <GuidAttribute("54D3FFD9-D42D-451C-A06D-2FC5384FD0E0")> _
    Enum enuFulcrumArmedRule
        ''' <summary>
        ''' With no explicit values these take 0 and 1 by declaration order, which matches
        ''' enuFulcrumTradeRule. Reordering them changes the numbers.
        ''' </summary>
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

    ' Enumeration for Fulcrum Trade Condition
    <GuidAttribute("B352E5DC-4947-425A-AAF6-761987440F7B")> _
    Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' There is no Flags attribute, so enuBoth is its own value. enuLong Or enuShort gives
        ''' 1, not 2.
        ''' </summary>
        enuLong = 0
        enuShort = 1
        enuBoth = 2
    End Enum

    ' Enumeration to show the state of the Fulcrum object
    <GuidAttribute("3C61389D-D962-4362-B3F6-BA6CB2E55C26")> _
    Enum enuFulcrumState
        ''' <summary>
        ''' States start at 1, so a zero State matches no member. A default-initialized
        ''' enuFulcrumState holds 0, not enuActive.
        ''' </summary>
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    ' Fulcrum ID
    Property FulcrumID() As Integer

    Property State() As enuFulcrumState

    Property AdjustPosition() As Boolean

    Property ATRPeriods() As Integer

    'Trade Condition: Long, short or both
    Property ArmedCondition() As enuFulcrumTradeCondition

    ' Broker name - blank for a pure OT symbol
    Property Broker() As String

    ' Symbol
    Property Symbol() As String
    'Country
    Property Country() As String

    'New methods to satisfy the VB6 entry filters
    Property Exchange() As String
    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType together form the symbol key that
    ''' IFulcrumManager lookups take.
    ''' </summary>
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short


    ' Date 1
    Property Date1() As System.DateTime

    ' Date 2
    Property Date2() As System.DateTime

    ' Date Fulcrum was activated
    '(used in Session View)
    Property DateActivated() As System.DateTime

    ' Date Fulcrum will expire
    Property DateExpired() As System.DateTime

    ' Date Fulcrum was analyzed
    Property DateLastAnalyzed() As System.DateTime


    ' Price 1
    Property Price1() As Single

    ' Price 2
    Property Price2() As Single

    ' Flag indicating the Trading level cushion is in effect 
    Property TradingCushionActive() As Boolean

    ' Cushion value 
    Property TradingCushion() As Single

    ' Cushion value Unit
    Property TradingCushionUnit() As IOrder.enuOffsetUnit

    ' The calculated 'Cushion' value for the higher of Price1 and Price2
    ' These are calculated based on the cushion percentage change from the Fulcrum level
    Property TradingUpperCushionLevel() As Single
    Property TradingLowerCushionLevel() As Single

    ' Flag indicating the Fulcrum level cushion is in effect 
    Property FulcrumCushionActive() As Boolean

    ' Cushion value 
    Property FulcrumCushion() As Single

    ' Cushion value Unit
    Property FulcrumCushionUnit() As IOrder.enuOffsetUnit

    ' The calculated 'Cushion' value for the higher of Price1 and Price2
    ' These are calculated based on the cushion percentage change from the Fulcrum level
    Property FulcrumUpperCushionLevel() As Single
    Property FulcrumLowerCushionLevel() As Single

    ' The value of the calculated Fulcrum level
    Property FulcrumLevel() As Single

    ' Flag indicating the Fulcrum level should respect the TP direction 
    Property RespectSignalDirection() As Boolean

    ' Flag indicating the FulcrumLevel is always active
    Property AlwaysActive() As Boolean

    ' The number of periods a Fulcrum is active
    Property PeriodsActive() As Integer

    ' The number of periods left in the life of this Fulcrum
    Property PeriodsRemaining() As Integer

    ' The account in which the Fulcrum was created in
    Property AccountName() As String

    ' Initial Quantity
    Property InitialQuantity() As Single

    ' Trade Plan to trade
    Property TradePlan() As String

    ' Trade and Arming rule Properties
    Property ArmedRule() As enuFulcrumArmedRule
    ''' <summary>
    ''' ArmedRule and TradeRule use separate enums with the same members and numbers. Converting
    ''' between them works only through the numeric value.
    ''' </summary>
    Property TradeRule() As enuFulcrumTradeRule
    Property TradeCondition() As enuFulcrumTradeCondition

    'counter to track the # of times the Fulcrum is re-activated: similar to Price Arm monitor. 
    Property ReActivateCount() As Integer

    'property that tells the Caller if the Fulcrum this Period is Active
    ReadOnly Property Active() As Boolean

    Property ArmWithinZone() As Boolean

End Interface
