' Controls a lab session: start it from a date with capital, continue, advance a bar for a given
' periodicity and compression, and end it. It can also show account, position, order and
' notification views and exposes a broker client. It inherits IDisposable.
Imports System.Runtime.InteropServices

<GuidAttribute("322FD80B-9CBC-4274-A759-F4AC4AD4A5EA")> _
Public Interface ILabControl
    Inherits IDisposable

#Region "Methods"

    Sub StartLabSession(ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()

    'NOTE: Must call these external interface functions to properly advance Lab bar
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

#End Region

#Region "Properties"

    ReadOnly Property Client() As IBrokerClient

#End Region

End Interface
