' Controls a game-mode trading session. StartGameSession takes a date, starting capital, a default
' quantity and an auto execution flag, and EndGameSession ends the session. Between them,
' deposits, account figures and the account, position, order and notification views are available.
Imports System.Runtime.InteropServices

<GuidAttribute("FF132B10-CC29-417C-8474-7122A1207114")> _
Public Interface IGameControl : Inherits IDisposable

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    ReadOnly Property GameModeAccountName() As String
    Sub MakeDeposit(ByVal dDeposit As Double)
    ''' <summary>
    ''' All five account figures come back through ByRef parameters, not as a return value.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()
    Property AutoTPExecution() As Boolean

    ' Read and set Game Mode Default Quantity
    Property DefaultQuantity() As Single

    ReadOnly Property Client() As IBrokerClient
End Interface
