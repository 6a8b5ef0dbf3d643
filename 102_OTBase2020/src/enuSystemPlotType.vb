' System plot style: none -1, full 0, annotation 1, or both 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("2DB685C8-4E7F-4465-969E-E0D64ECA8092")>
Public Enum enuSystemPlotType
	enuSystemPlotTypeNone = -1
	enuSystemPlotTypeFull
	enuSystemPlotTypeAnnotation
	enuSystemPlotTypeBoth
End Enum
