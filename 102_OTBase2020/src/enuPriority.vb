' Priority levels from high 0 through normal and low to system 3.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("627D2CEA-6312-4D81-858C-5B417F9B8C97")>
Public Enum enuPriority
	enuPriorityHigh = 0
	enuPriorityNormal
	enuPriorityLow
	enuPrioritySystem
End Enum
