' Chooses how a system is plotted. None is -1, outside the 0 to 2 range.
Imports System.Runtime.InteropServices

<Guid("1834A6C7-EAB4-433D-B411-6647A3F5B32B")> Public Enum enuSystemPlotType
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull = 0
    enuSystemPlotTypeAnnotation = 1
    enuSystemPlotTypeBoth = 2
End Enum
