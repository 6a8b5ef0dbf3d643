' Symbol test priorities: chart 0, manual test 1, train 2, then seven bulk variants from 3 to 9.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("93711345-1692-4D4F-81D4-C19B67290D06")>
Public Enum enuSymbolTestPriority
	enuPriorityChart = 0
	enuPriorityManualTest
	enuPriorityTrain
	enuPriorityBulkChartPendingSignal
	enuPriorityBulkChartOpenTrade
	enuPriorityBulkPendingSignal
	enuPriorityBulkOpenTrade
	enuPriorityBulkChartNoPendingSignal
	enuPriorityBulkNewSignal
	enuPriorityBulk
End Enum
