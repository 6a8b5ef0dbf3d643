' Controls a game trading session through a broker client. A session starts at a date with
' starting capital, a quantity and an automatic trade-plan execution flag. The interface takes
' deposits, returns cash, longs, shorts, margin and equity through ByRef Doubles, and shows end
' results and account, position, order and notification info. It is disposable.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("6334EFFC-9975-4CAF-8FA2-B9A4606A5CD2")>
Public Interface IGameControl

    Inherits IDisposable

#Region "Properties"
    ReadOnly Property GameModeAccountName() As String

    Property AutoTPExecution() As Boolean

    Property DefaultQuantity() As Single

    ReadOnly Property Client() As IBrokerClient

#End Region


#Region "Methods"

    Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
    Sub EndGameSession()
    Sub MakeDeposit(ByVal dDeposit As Double)
    Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
    Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

#End Region


End Interface
