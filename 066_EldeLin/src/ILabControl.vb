' Declares a COM-visible contract for driving a simulated trading session: start, continue or end
' it, advance the timeline by periodicity and compression, trigger automatic trading, and open
' account, position, order and notification screens. Implementers must also implement IDisposable.
Imports System.Runtime.InteropServices

<Guid("B6F57850-B0D7-4A4E-AE7B-7E4C1636E17D")> _
Public Interface ILabControl
    Inherits System.IDisposable

    ' Lab session methods
    Sub StartLabSession(ByVal sAccountName As String, _
                        ByVal dStartDate As Date, _
                        ByVal dStartingCapital As Double)
    ''' <summary>
    ''' Neither call takes arguments, so they act on whatever session state the implementer already
    ''' holds.
    ''' </summary>
    Sub ContinueLabSession()
    Sub EndLabSession()

    ' Timeline methods
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal bFastest As Boolean)

    Sub OmniFundsAutoTrade()

    ' Display screens methods
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    ' EliteAccount methods
    Sub EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String)

    ' Properties
    Readonly Property Client As IBrokerClient
End Interface
