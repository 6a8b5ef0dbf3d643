' Controls a lab session for a named account. A session is started from a date with starting
' capital, then continued or ended. Bars are stepped forward by periodicity and compression, and
' account, position, order and notification views can be shown.
Imports System.Runtime.InteropServices

<GuidAttribute("B62BD8BD-15D4-485C-AD2C-B310DE5424B7")> _
Public Interface ILabControl : Inherits IDisposable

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

    ' Temp Fix to to Fax timing diagrams and quarterly backtest
    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)

End Interface
