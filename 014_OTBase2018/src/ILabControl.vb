' Controls a lab session. Start it with an account, date and capital, continue it, advance bars
' per timeframe, and end it. Info windows and auto-trade are also exposed. Disposable.
Imports System.Runtime.InteropServices

<Guid("64420505-6956-4F56-AB0F-AE6BF9EB98FE")> _
Public Interface ILabControl
    Inherits System.IDisposable

    ReadOnly Property Client() As IBrokerClient
    Sub StartLabSession(ByVal sAccountName As String, ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bFastest As Boolean)
    Sub OmniFundsAutoTrade()
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()
    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)

End Interface
