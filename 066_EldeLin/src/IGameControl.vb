' Contract for a game session with a start date, starting capital and default quantity, plus
' deposits, account value queries, end results and the IBrokerClient behind it.
Imports System.Runtime.InteropServices
Imports OSDAO

<Guid("59918CBD-A2D2-458F-ADAF-9C624CB9780D")> _
Public Interface IGameControl
    Inherits IDisposable

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
    ''' <summary>
    ''' Returns cash, longs, shorts, margin and equity in one call through five ByRef arguments.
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
