Imports System.Runtime.InteropServices

''' <summary>
''' The Guid is fixed for COM. The session owner must call Dispose when finished.
''' </summary>
<Guid("AF0AB328-5B19-4DD6-9F8C-4DF449924ED4")> _
Public Interface IGameControl
    Inherits IDisposable

    'Returns the name of the GameMode account
    ReadOnly Property GameModeAccountName() As String

    'Game Mode Controls
    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)

    ''' <summary>
    ''' All five values come back through ByRef arguments. Pass variables: an expression receives a
    ''' temporary copy and the result is lost.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    'Defaults quantity trades
    Property DefaultQuantity() As Single

    'If true, signals that occur during game mode will be overwritten on Analyze
    Property AutoTPExecution() As Boolean

    'The GameMode Client
    ReadOnly Property Client() As IBrokerClient

End Interface
