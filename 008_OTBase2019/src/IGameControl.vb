' Runs a game session against an IBrokerClient. A session opens with a date, starting capital,
' default quantity and an automatic execution flag, can take further deposits, and is inspected
' through the Show methods and GetAccountValues. EndGameSession closes it. No member reports
' whether a session is open, so callers track that themselves. Inheriting IDisposable lets callers
' wrap the controller in Using.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("F159A2DA-B053-480A-A4E0-79CB774828BF")> _
Public Interface IGameControl
    Inherits IDisposable

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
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
