Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' ContinueLabSession and EndLabSession take no account or date, so they act on the session opened
''' by StartLabSession. Inherits IDisposable for release.
''' </summary>
<Guid("8682352C-D9D4-4B3F-9B5B-0C56A236DFB5")> Public Interface ILabControl : Inherits IDisposable

    ''' Starts and Stops the client
    ''' 
    Sub StartLabSession(ByVal sAccountName As String, ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()

    ''' Actually does the trade dispatch between backtesting and real time
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bFastest As Boolean)

    Sub OmniFundsAutoTrade()

    ''' Various Windows
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    ''' Retrieves the current client and the class and all derived classes behind it in the hierarchy
    ReadOnly Property Client() As IBrokerClient

    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)
End Interface
