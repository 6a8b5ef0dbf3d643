' Recalculation flags. All is 3, the system-plot bit 1 ORed with the refresh bit 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("C4027E78-0A2A-4C99-A094-D14F6237CB5D")>
Public Enum enuRecalcChart
	enuRecalcChartSystemPlot = 1
	enuRecalcChartRefresh = 2
	enuRecalcChartAll = enuRecalcChartSystemPlot Or enuRecalcChartRefresh
End Enum
