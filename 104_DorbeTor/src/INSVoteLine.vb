' Exposes the read side of a vote line. It returns voted signals with their records, pattern info
' and long/short scores, the orders built from them in two element types, and summary statistics.
' Every query takes a periodicity/compression pair as its key.
Option Strict Off
Option Explicit On
''' <summary>
''' Summary of INSVoteLine.
''' </summary>
<Runtime.InteropServices.Guid("04FD2E35-33BE-4427-81AB-E65F26CF3C35")> _
Public Interface INSVoteLine
	Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
	Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

	Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
	Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer
       Function GetOrdersEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As IOrderStrategy) As Integer

	Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)
End Interface
