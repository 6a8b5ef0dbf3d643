' Controls a lab trading session on an account, started at a date with starting capital, that can
' be continued or ended. It advances bars for a given periodicity and compression, optionally at
' the fastest pace, and shows account, position, order and notification info. It is disposable.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("D5917C79-55ED-4EA0-8110-95ECAAFDA076")>
Public Interface ILabControl
    Inherits IDisposable

#Region "Properties"

    ReadOnly Property Client() As IBrokerClient

#End Region


#Region "Methods"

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

#End Region


End Interface
