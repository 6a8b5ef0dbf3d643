Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' Game Control gives access to OTBase's game functions.
''' </summary>
<Guid("81396B30-864E-4797-93B9-FD45E0C37B75")> _
 Public Interface IGameControl
    Inherits IDisposable

    ''' <summary>
    ''' Sets or gets whether or not OTBase will automatically execute TradePlans when a trade is signaled.
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks>The default is true for backwards compatibility.</remarks>
    Property AutoTPExecution() As Boolean

    ''' <summary>
    ''' Gets or sets the quantity to be used for new tradeplans.
    ''' </summary>
    ''' <value>Single value.</value>
    Property DefaultQuantity() As Single

    ''' <summary>
    ''' Starts a game session. Tradeplans will not be started (ready) until AdvanceBar is called.
    ''' </summary>
    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, _
                    ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)

    ''' <summary>
    ''' Ends the current game session. 
    ''' </summary>
    ''' <remarks>Everything that has to do with game session is wiped out.</remarks>
    Sub EndGameSession()

    ''' <summary>
    ''' The deposit is a Double, the same type as the starting capital passed to StartGameSession.
    ''' </summary>
    Sub MakeDeposit(ByVal dDeposit As Double)
    ''' <summary>
    ''' All five values come back ByRef and the Sub returns nothing, so the caller must pass
    ''' variables for cash, longs, shorts, margin and equity.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    ''' <summary>
    ''' Takes the same four-part symbol key used across these interfaces.
    ''' </summary>
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    ''' <summary>
    ''' Returns the client that is used to communicate with a brokerage.
    ''' </summary>
    ''' <remarks>
    ''' Generally one would use the default broker, which can be defined under the Brokerage module.
    ''' </remarks>
    ReadOnly Property Client() As IBrokerClient

    ''' <summary>
    ''' Read-only; a game session exposes its account by name only.
    ''' </summary>
    ReadOnly Property GameModeAccountName() As String

End Interface
