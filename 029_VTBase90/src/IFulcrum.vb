' Defines a fulcrum: a symbol's identity, two dated price points, trading and fulcrum cushion
' settings, a lifecycle state, and the rules for when it arms and when it trades. Callers get
' instances through Initialize or Clone and transfer settings between instances with
' CopyProperties. Because the interface inherits IComparable, every implementation must supply
' CompareTo, so fulcrums can be ordered in sorted collections. The Guid attributes give the
' interface and its nested enums fixed COM identities, so they must stay unchanged once clients
' are built against them.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("A5447687-B889-4AB5-9D3C-FC965BBA2FE6")> _
Public Interface IFulcrum
	Inherits IComparable

	<Guid("7E757DCC-1D8A-4719-B50D-F133AFF90FF8")> _
	Enum enuFulcrumArmedRule
		enuLastTradeCrossesLevel
		enuBarClosesThruLevel
	End Enum

	<Guid("AD62F47C-ABD6-4CCE-B7FA-634C8A7867CF")> _
	Enum enuFulcrumState
		''' <summary>
		''' Numbering starts at 1, so no state equals 0; a newly declared variable of this type
		''' holds 0, which matches no named member.
		''' </summary>
		enuActive = 1
		enuArmed = 2
		enuFired = 3
		enuInTrade = 4
		enuExpired = 5
	End Enum

	<Guid("E75982DA-901A-4A2B-A1F5-20A9BF86610E")> _
	Enum enuFulcrumTradeRule
		enuLastTradeCrossesLevel
		enuBarClosesThruLevel
	End Enum

	<Guid("2E2618F4-8025-4558-A7D6-F789AD856ADC")> _
	Enum enuFulcrumTradeCondition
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
	''' <summary>
	''' Typed with enuFulcrumTradeCondition, the same enum TradeCondition uses.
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
	Property ArmedRule() As enuFulcrumArmedRule
	Property TradeRule() As enuFulcrumTradeRule
	Property TradeCondition() As enuFulcrumTradeCondition
	Property ReActivateCount() As Integer
	''' <summary>
	''' Read-only, so callers can query it but cannot set it; State, by contrast, is writable.
	''' </summary>
	ReadOnly Property Active() As Boolean
	Property ArmWithinZone() As Boolean
End Interface
