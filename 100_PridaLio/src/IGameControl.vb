' Runs a simulated trading game session: start it from a date with capital, quantity and an
' auto-execution flag, deposit, read account values and show account, position, order and
' notification views. It inherits IDisposable.
Imports System.Runtime.InteropServices

<GuidAttribute("A5DCAAF0-B9EB-40DB-A1FF-F7DAD03EC355")> _
Public Interface IGameControl
    Inherits IDisposable

#Region "Methods"

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
    ''' <summary>
    ''' All five account figures come back through ByRef Doubles in one call, so callers must pass
    ''' variables.
    ''' </summary>
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)


    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

#End Region

#Region "Properties"
    Property AutoTPExecution() As Boolean
    Property DefaultQuantity() As Single
    ReadOnly Property GameModeAccountName() As String

    ReadOnly Property Client() As IBrokerClient

#End Region

End Interface
