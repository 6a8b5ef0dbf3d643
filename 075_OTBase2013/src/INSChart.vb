' Chart contract: record count, right-edge date, the start and end dates used for BT, timeframe
' switching, dirty marking with a reason, right-click menu events, auto-scale flags and a window
' handle.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("6CC6D7A4-96B9-4258-9B99-08A4527CA2A9")> _
Public Interface INSChart

    Property NumRec() As Integer

    Property RightDate() As Date

    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ReadOnly Property DP() As IOTDP

    ''' <summary>
    ''' The default property takes a periodicity and a compression, so chart(p, c) reads that
    ''' timeframe's series.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    Sub SetDirty(ByVal sReason As String)

    ''' <summary>
    ''' Sets periodicity and compression together in one call.
    ''' </summary>
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Replaced Edit() with SetMenuEvent()

    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    Property AutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean

    Property Template() As Object

    ReadOnly Property ChartHandle() As Integer

End Interface
