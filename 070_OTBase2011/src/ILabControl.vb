' Declares a lab session that is started, continued and ended, and stepped with AdvanceBar at a
' given periodicity and compression. It exposes its IBrokerClient and inherits IDisposable.
Imports System.Runtime.InteropServices

<Guid("A9B08B9E-E1FF-4095-B7DD-80AA9984A0AC")> _
Public Interface ILabControl
    Inherits IDisposable

    Sub StartLabSession(ByVal dStartDate As Date, ByVal dStartingCapital As Double)
    Sub ContinueLabSession()
    Sub EndLabSession()
    Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub ShowNotifications()

    ReadOnly Property Client() As IBrokerClient
End Interface
