' Declares a chart that exposes its record count, its right-edge and back-test dates and its
' primary data series. Through the Default indexed DPEx it also gives a series per periodicity and
' compression.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("864FA57D-AB43-4A01-B2DA-8D0D5C5CB7B3")> _
Public Interface INSChart
    Property NumRec() As Integer
    Property RightDate() As Date
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' Because it is Default, it can be read as chart(periodicity, compression).
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    Sub SetDirty(ByVal sReason As String)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    Property AutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean
    Property Template() As Object

    ReadOnly Property ChartHandle() As Integer
End Interface
