' Controls a game trading session. StartGameSession sets the date, starting capital, default
' quantity and auto execution flag, and EndGameSession ends it. Between those two calls, deposits,
' account values and info windows are available. It inherits IDisposable.
Imports System.Runtime.InteropServices

<Guid("05F8007D-9ABA-4B45-947B-61652B3BDB9B")> _
Public Interface IGameControl
    Inherits System.IDisposable

    ' ### Note: We no longer have to implement ISession as the new controller
    '           model ensures this functionality.

    Property AutoTPExecution() As Boolean
    Property DefaultQuantity() As Single
    ReadOnly Property GameModeAccountName() As String
    ReadOnly Property Client() As IBrokerClient
    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
    ''' <summary>
    ''' All five account figures come back through ByRef Double arguments.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

End Interface
