' Gives a chart's view of its data: record count, right-edge and backtest dates, its data
' provider, and a default indexer DPEx that looks up a provider by periodicity and compression, so
' chart(p, c) calls it.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("2706577E-4599-490B-84DC-A5605B33B5B0")> _
Public Interface INSChart
	Property NumRec() As Integer
	Property RightDate() As DateTime 
	Property BTStartDate() As DateTime 
	Property BTEndDate() As DateTime 
	ReadOnly Property DP() As IOTDP
	Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
	Sub SetDirty(ByVal sReason As String)
	Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
	Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)
	Property AutoScale() As Boolean
	Property AutoScaleLockVisible() As Boolean
	Property Template() As Object
	ReadOnly Property ChartHandle() As Integer
End Interface
