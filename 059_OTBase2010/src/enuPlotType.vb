' Kinds of chart plot, consecutive from none (0) to measurement (7).
Imports System.Runtime.InteropServices

' 6/24/2010 - Added enuPlotTypeMeasurement
<Guid("A4542B71-1309-4448-A402-88C8DAF40268")> Public Enum enuPlotType
  enuPlotTypeNone = 0
  enuPlotTypeSystem = 1
  enuPlotTypeIndicator = 2
  enuPlotTypeFilter = 3
  enuPlotTypeStops = 4
  enuPlotTypePatterns = 5
  enuPlotTypeTradePlans = 6
  enuPlotTypeMeasurement = 7
  ''' <summary>
  ''' One past the last type, so it counts the members 0 to 7.
  ''' </summary>
  enuNumPlotTypes = 8
End Enum
