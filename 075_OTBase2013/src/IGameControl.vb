' Controls a game session: it starts with a date, starting capital, a default quantity and a flag
' for automatic trade-plan execution, and it exposes account figures, display windows and the
' broker client used during the session. The interface inherits IDisposable.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D52BA23E-B0C5-4BC9-8B08-70A7E9A86613")> _
Public Interface IGameControl
    Inherits System.IDisposable

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)

    Sub EndGameSession()

    Sub MakeDeposit(ByVal dDeposit As Double)

    ''' <summary>
    ''' Returns five account figures together through ByRef parameters, so callers must pass
    ''' variables, not expressions.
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
