' Stacking levels from back (0) to the frontmost (3).
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("5BBB23B5-43B0-48D2-9CC6-D33F421877AA")> _
Public Enum enuZOrder
	enuZOrderBack = 0
	enuZOrderMiddle = 1
	enuZOrderFront = 2
	enuZOrderFrontFront = 3
End Enum
