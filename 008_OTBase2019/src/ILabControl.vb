' Runs a lab session on a named account from a start date and capital. AdvanceBar steps it at a
' chosen periodicity and compression, and the session's IBrokerClient and info views are exposed.
' It is disposable through IDisposable.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("FCC6B31A-97BF-45B8-BC94-05A1D8666E44")> _
Public Interface ILabControl
    Inherits IDisposable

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

    ReadOnly Property Client() As IBrokerClient
End Interface
