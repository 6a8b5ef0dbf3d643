' Models a fulcrum as a sortable, cloneable record of symbol, timeframe, anchor dates and prices,
' cushion settings, trade rules and lifecycle state. IFulcrumManager adds, edits, analyzes, arms
' and deletes fulcrums, and IFulcrumNotify hears when one fires. The manager computes levels with
' CalculateFulcrumLevels or EstablishFulcrumLevels, tests Armed against cushion levels, and
' AnalyzeFulcrum yields an order action.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("D5491F9E-7921-4D4C-8B6A-D32C55736882")> _
Public Interface IFulcrum
    Inherits IComparable

    ''' <summary>
    ''' enuActive is pinned to 1 and the rest count up implicitly, so enuArmed = 2, enuFired = 3,
    ''' enuInTrade = 4 and enuExpired = 5. No member equals 0, which is the value of an unassigned
    ''' enum variable.
    ''' </summary>
    <Guid("D2EA3530-CA12-41A3-B13A-51A06441305E")> Enum enuFulcrumState
        enuActive = 1
        enuArmed
        enuFired
        enuInTrade
        enuExpired
    End Enum

    ''' <summary>
    ''' Values are 0, 1 and 2; both ArmedCondition and TradeCondition use this type.
    ''' </summary>
    <Guid("A60161D2-D3F9-4107-BC79-366B48EF6779")> Enum enuFulcrumTradeCondition
        enuLong = 0
        enuShort
        enuBoth
    End Enum

    ''' <summary>
    ''' enuFulcrumArmedRule and enuFulcrumTradeRule share member names and values but are distinct
    ''' types, so converting one to the other under Option Strict On needs CType.
    ''' </summary>
    <Guid("1EACEC78-8F63-44FB-923E-05F99F7BF004")> Enum enuFulcrumArmedRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
    End Enum

    <Guid("D8C81998-760B-46C3-90C7-C193A06E59AB")> Enum enuFulcrumTradeRule
        enuLastTradeCrossesLevel = 0
        enuBarClosesThruLevel = 1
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
    ''' <summary>
    ''' Trading and fulcrum cushions each have an active flag, a size, an offset unit, and upper and
    ''' lower level properties.
    ''' </summary>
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
    ''' <summary>
    ''' Active is read-only, unlike State, so it cannot be set through this interface.
    ''' </summary>
    ReadOnly Property Active() As Boolean
    Property ArmWithinZone() As Boolean
End Interface

<Guid("BCB618EB-5064-4C50-B14E-AF034416BE51")> _
Public Interface IFulcrumManager
    Inherits IDisposable

    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
    Sub BringEditorToFront()
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' The first five arguments are ByRef, so the editor can replace the caller's fulcrum,
    ''' template, entry type and long and short positions; delAddParam is a CStrategyBlockBase
    ''' delegate.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, _
                                 ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, _
                                 ByRef sPositionShort As String, ByVal sPath As String, _
                                 ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
                                 ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum
    ''' <summary>
    ''' Returns the order action as IOrder.enuOrderAction and writes a cushion level through ByRef
    ''' fOrderCushionLevel.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction
    ''' <summary>
    ''' Takes a price, the lower and upper fulcrum cushion levels as Singles, and a bLong flag
    ''' alongside oFulcrum.
    ''' </summary>
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
    ''' <summary>
    ''' oFulcrum is ByRef, so the call may replace the caller's reference, not only set its
    ''' properties.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    Sub ShowFulcrumList()
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Returns a non-generic SortedList, so its values come back As Object and need a cast to
    ''' IFulcrum under Option Strict On.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface

<Guid("D153361B-0797-432C-9D7B-B4D72D7F3CB2")> _
Public Interface IFulcrumNotify
    ReadOnly Property Name() As String
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
End Interface
