Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Inheriting IComparable lets arrays and lists of fulcrums be sorted with the default comparer, so
''' CompareTo must give one consistent order across all fulcrums.
''' </summary>
<Guid("D2B05673-11CD-4C83-8005-B83104ADD9C3")> Public Interface IFulcrum : Inherits IComparable
#Region "Enumerated Constants"
    ''' A Fulcrum can only be in one of the following states.
    <Guid("1A575A08-3A65-443A-9A94-60D0C2C361CC")> Enum enuFulcrumState
        ''' <summary>
        ''' States start at 1, so 0 names no state; an uninitialized enuFulcrumState field reads 0
        ''' and matches none of these members.
        ''' </summary>
        enuActive = 1
        enuArmed = 2
        enuFired = 3
        enuInTrade = 4
        enuExpired = 5
    End Enum

    ''' Every Fulcrum is either a Long or Short entry.
    <Guid("79F1FB09-814F-453E-AFD6-1F8B98820308")> Enum enuFulcrumTradeCondition
        ''' <summary>
        ''' enuLong is 0, the value of any unset enuFulcrumTradeCondition, so an uninitialized
        ''' TradeCondition or ArmedCondition means long rather than both.
        ''' </summary>
        enuLong
        enuShort
        enuBoth
    End Enum

    ''' This enum dictates how a Fulcrum state switches from Armed to Fired state. 
    '''   If the user sets the Armed threshold within the Fulcrum's price band, the
    '''   fulcrum determines the Armed state immediately. Otherwise, the Fulcrum transition
    '''   is dependent upon what the assigned enuFulcrumArmedRule is set to.
    '''   Here are the definitions:
    '''   enuLastTradeCrossesLevel
    '''         Armed Condition for Long Fulcrum: low > FulcrumLowerCushionLevel
    '''         Armed Condition for Short Fulcrum: high < FulcrumUpperCushionLevel
    '''   enuBarClosesThruLevel
    '''         Armed Condition for Long Fulcrum: close > FulcrumLowerCushionLevel
    '''         Armed Condition for Short Fulcrum: close < FulcrumUpperCushionLevel
    '''   When condition is true then the Fulcrum's state switches from Active to Armed.
    <Guid("D205A942-CD36-41AE-BBCD-BD3A426439B2")> Enum enuFulcrumArmedRule
        ''' <summary>
        ''' enuLastTradeCrossesLevel is 0, so an unset ArmedRule uses the low and high test, not the
        ''' close test.
        ''' </summary>
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

    ''' This enum dictates how a Fulcrum state switches from Armed to Fired state. 
    '''   If armed state is false but the Fulcrum's price band is penetrated, the Fulcrum is
    '''   then in the fired state. Otherwise, the Fulcrum transition is dependent upon what 
    '''   the assigned enuFulcrumTradeRule is set to. When in the Armed state and the Trade 
    '''   rule dictates the fulcrum then returns true. Using this rule, the Fulcrum state is
    '''   thus set to enuFired. Once set to enuFired, the fulcrum nevers reverts back to
    '''   enuArmed state. Here are definitions of the enuFulcrumTradeRule enums.
    '''   enuLastTradeCrossesLevel
    '''         Trading Condition for Long Fulcrum: low > FulcrumLowerCushionLevel
    '''         Trading Condition for Short Fulcrum: high < FulcrumUpperCushionLevel
    '''   enuBarClosesThruLevel
    '''         Trading Condition for Long Fulcrum: close > FulcrumLowerCushionLevel
    '''         Trading Condition for Short Fulcrum: close < FulcrumUpperCushionLevel
    '''   When condition is true then the Fulcrum's state switches from Active or Armed to Fired.
    <Guid("3972675D-21F9-4BB6-B8D9-BB93E95E71F1")> Enum enuFulcrumTradeRule
        ''' <summary>
        ''' As with the armed rule, an unset TradeRule is 0 and selects enuLastTradeCrossesLevel.
        ''' </summary>
        enuLastTradeCrossesLevel
        enuBarClosesThruLevel
    End Enum

#End Region

#Region "Initialize"
    ''' Initialize a instance with default values from the multiple strategy system. 
    Function Initialize() As IFulcrum
    Function Clone() As IFulcrum
    Sub CopyProperties(ByVal oFulcrum As IFulcrum)
	
#End Region

#Region "Dealing with Fulcrum Indexes"
    ''' <summary>
    ''' The manager's EditFulcrum, DeleteFulcrum and FulcrumLoaded find fulcrums by this ID, so it
    ''' must stay unique and unchanged while the manager holds the fulcrum.
    ''' </summary>
    Property FulcrumID() As Integer
#End Region

#Region "Fulcrum State Related Properties"
    ''' This state variable is set from within classes responsible for maintaining 
    '''   Fulcrum behavior. Users of this object are discouraged from changing the
    '''   state of Fulcrum on their own without the help of the code that drives the
    '''   behavior. Setting the state variable on the fly can have consequences.
    Property State() As enuFulcrumState

    ''' In trade-plan creation process, this boolean in set when the fulcrum is created
    '''   from a different symbol. The Fulcrum is created on a a given symbol but plotted
    '''   on another symbol. This is because strategies are set either on an Index, a 
    '''   Sector, or an Industry Group but the actual symbol is traded. The Fulcrum is originally
    '''   created based on its parent price levels and then adjusted based on a constant 
    '''   delta price when added to another symbol. This properties tells the Fulcrum that
    '''   when displayed to re-adjust the price. This is because the parent may be a price 
    '''   of say 500 while the child may be 1.50. Therefore, the Fulcrum must be re-adjusted
    '''   when displayed or traded.
    Property AdjustPosition() As Boolean

	''' ATR Periods property
	Property ATRPeriods() As Integer

    ''' When creating a fulcrum, Fulcrum watches only for a trade condition based
    ''' on whether this condition is selected. Optimizer wants this so that it can
    ''' test long-only or short-only fulcrums.
    Property ArmedCondition() As enuFulcrumTradeCondition

#End Region

#Region "FulcrumID vs. Symbol contract properties"

    ''' Unique_ID used to associate fulcrums with name of the Online Broker doing trades.
    '''   This allows the fulcrum object to store the latest trading platform with which 
    '''   thre is a synchronization.
    Property Broker() As String

    ''' Unique_ID used to associate fulcrums with their symbols in OTBase or 
    '''   IndexID for RT System.inc. Does not change.
    Property Symbol() As String

    ''' Unique_ID used to associate fulcrums with their countriesin OTBase.
    '''   Does not change.
    Property Country() As String

    ''' Unique_ID used to associate fulcrums with their exchanges in OTBase.
    '''   Does not change.
    Property Exchange() As String

    ''' Unique_ID used to institute one fulcrum peg for each symbol per symbol type.
    '''   Does not change.
    Property SymbolType() As enuSymbolType

#End Region

#Region "Periodicity and Compression"
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

#End Region

#Region "Date Parameters"

#Region "User Controlled Date Properties"
    ''' First of two mandatory date parameters that defines a Fulcrum line.
    Property Date1() As Date

    ''' Second of two mandatory date parameters that defines a Fulcrum line.
    Property Date2() As Date
    ''' <summary>
    ''' Date is a value type, so an unset DateActivated or DateExpired holds Date.MinValue, never
    ''' Nothing; test against that value to detect an unset date.
    ''' </summary>
    Property DateActivated() As Date
    Property DateExpired() As Date

#End Region

    Property DateLastAnalyzed() As Date

#End Region

    ''' <summary>
    ''' Single keeps 24 bits of mantissa. Between 131072 and 262144, neighbouring values are 1/64
    ''' apart, so prices in that range cannot keep every cent distinct.
    ''' </summary>
    Property Price1() As Single
    Property Price2() As Single

#Region "Fulcrum Line Properties"
    Property TradingCushionActive() As Boolean
    Property TradingCushion() As Single
    Property TradingCushionUnit() As IOrder.enuOffsetUnit
    Property TradingUpperCushionLevel() As Single
    Property TradingLowerCushionLevel() As Single

    Property FulcrumCushionActive() As Boolean
    Property FulcrumCushion() As Single
    Property FulcrumCushionUnit() As IOrder.enuOffsetUnit
    ''' <summary>
    ''' Per the rule notes above, long fulcrums are tested against FulcrumLowerCushionLevel and
    ''' short fulcrums against FulcrumUpperCushionLevel; swapping the two levels reverses both
    ''' tests.
    ''' </summary>
    Property FulcrumUpperCushionLevel() As Single
    Property FulcrumLowerCushionLevel() As Single
    Property FulcrumLevel() As Single

    Property RespectSignalDirection() As Boolean

#End Region

    Property AlwaysActive() As Boolean

#Region "Periodic Active countdown properties"
    Property PeriodsActive() As Integer
    Property PeriodsRemaining() As Integer

#End Region

#Region "Trade Plan properties with which a Fulcrum can be tagged with"
    Property AccountName() As String

    ''' <summary>
    ''' Quantities are Single: whole numbers up to 16,777,216 are exact, and above that odd counts
    ''' round to a neighbouring even value.
    ''' </summary>
    Property InitialQuantity() As Single

    Property TradePlan() As String
    Property ArmedRule() As enuFulcrumArmedRule
    Property TradeRule() As enuFulcrumTradeRule
    Property TradeCondition() As enuFulcrumTradeCondition
    Property ReActivateCount() As Integer

#End Region
#Region "Advanced Properties"
    ''' <summary>
    ''' Active has no setter here, so it cannot be assigned through this interface.
    ''' </summary>
    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean

#End Region

End Interface
