' Drives a lab session: start it at a date with a starting capital, continue it, advance it one
' bar at a time for a given periodicity and compression, then end it. The interface inherits
' IDisposable.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("518621AF-75B3-473E-8909-765E782FBB17")> _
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
