Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' This interface inherits IDisposable. EndLabSession is a separate member, so ending a session
''' and disposing are distinct calls.
''' </summary>
<Guid("F7EE9550-8383-439D-983B-52CB62612D39")>
Public Interface ILabControl
    Inherits IDisposable

    ' dStartingCapital ignored for IB from TWS API
    Sub StartLabSession(ByVal sAccountName As String, ByVal dStartDate As Date, ByVal dStartingCapital As Double)

    Sub ContinueLabSession()

    Sub EndLabSession()

    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bFastest As Boolean)

    ' OMNIFunds
    Sub OmniFundsAutoTrade()

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Sub ShowNotifications()

    'Used for connecting the Elite account added in the ClientSetup collection into ATA - no restart or re-login required.
    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)

    ReadOnly Property Client() As IBrokerClient

End Interface
