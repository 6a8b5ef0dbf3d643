' Drives a lab-mode session through its IBrokerClient. A session starts at a date with starting
' capital and can be continued or ended, bars advance by a given periodicity and compression, and
' views show account, position, order and notification details.
Imports System.Runtime.InteropServices

<Guid("84E7EE65-E702-4A49-AAE6-06E3F17EEC61")> _
Public Interface ILabControl
    Inherits IDisposable

    'The Lab Mode Client
    ReadOnly Property Client() As IBrokerClient

    'Lab Mode Controls
    Sub StartLabSession(ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

End Interface
