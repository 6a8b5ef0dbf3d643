' Controls a game session: StartGameSession takes a date, starting capital, default quantity and
' an auto-execution flag, and EndGameSession closes it. Deposits, account values and several Show
' views sit between them, and Dispose comes from IDisposable.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("270F2F44-56AF-45A9-AB7A-75A8EE843A8A")> _
Public Interface IGameControl
	Inherits System.IDisposable
	Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
	Sub EndGameSession()
	Sub MakeDeposit(ByVal dDeposit As Double)
	''' <summary>
	''' All five values come back through ByRef parameters rather than a return value.
	''' </summary>
	Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
	Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub ShowAccountInfo()
	Sub ShowPositionInfo()
	Sub ShowOrderInfo()
	Sub ShowNotifications()
	Property AutoTPExecution() As Boolean
	Property DefaultQuantity() As Single
	ReadOnly Property GameModeAccountName() As String
	ReadOnly Property Client() As IBrokerClient
End Interface
