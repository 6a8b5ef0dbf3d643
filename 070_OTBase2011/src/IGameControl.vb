' Declares a game-mode trading session. It is started with a date, starting capital, default
' quantity and auto execution flag, and ended with EndGameSession. In between it is funded,
' queried for account values and shown through the Show windows. It inherits IDisposable.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("20BB8C4A-333F-409E-A825-5EC93341C345")> _
Public Interface IGameControl
    Inherits IDisposable

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
    ''' <summary>
    ''' All five figures come back through ByRef Double parameters; there is no return value.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    Property AutoTPExecution() As Boolean
    Property DefaultQuantity() As Single
    ReadOnly Property Client() As IBrokerClient
    ReadOnly Property GameModeAccountName() As String
End Interface
