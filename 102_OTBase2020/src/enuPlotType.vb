' Categories of plot from 0 (none) to 7 (measurement). The last member, 8, equals the count of
' types before it.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("BA664562-03E6-4951-A79C-C8378CC20FC3")>
Public Enum enuPlotType
	enuPlotTypeNone
	enuPlotTypeSystem
	enuPlotTypeIndicator
	enuPlotTypeFilter
	enuPlotTypeStops
	enuPlotTypePatterns
	enuPlotTypeTradePlans
	enuPlotTypeMeasurement
	enuNumPlotTypes
End Enum
