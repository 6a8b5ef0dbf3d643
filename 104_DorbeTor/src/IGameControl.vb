' Runs a game session. It starts at a date with starting capital, a default quantity and an auto
' execution setting, then accepts deposits, reports account values, shows results and info views,
' and ends. Client exposes an IBrokerClient, and the interface is IDisposable.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D5ABA23F-A8E3-40A1-A447-EE54CFD80EA5")>
Public Interface IGameControl
    Inherits IDisposable

    ''' <summary>
    ''' fQuantity and bAutoTPExecution have the same types as the DefaultQuantity and
    ''' AutoTPExecution properties.
    ''' </summary>
    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)

    Sub EndGameSession()

    Sub MakeDeposit(ByVal dDeposit As Double)

    ''' <summary>
    ''' All five account figures come back through ByRef Double outputs in a single call.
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
