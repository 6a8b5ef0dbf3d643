' Controls a lab session that starts at a date with starting capital, can be continued or ended,
' and steps forward with AdvanceBar for a chosen periodicity and compression.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("CEEAEAF6-F4CB-4D4F-AB65-D60F1A7529CF")> _
Public Interface ILabControl
	Inherits System.IDisposable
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
