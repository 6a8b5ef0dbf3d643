' Plot choices where None is -1, so Full, Annotation and Both take 0, 1 and 2.
Option Explicit On

<System.Runtime.InteropServices.Guid("DD7D0625-F033-4A28-A9DF-D1B5FC0275FD")> _
Public Enum enuSystemPlotType
    enuSystemPlotTypeNone = -1
    enuSystemPlotTypeFull = 0
    enuSystemPlotTypeAnnotation
    enuSystemPlotTypeBoth
End Enum
