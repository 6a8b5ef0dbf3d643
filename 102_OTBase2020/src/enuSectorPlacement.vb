' Sector layout rule: automatic 0, MaxRows 1, or MaxCols 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("93C6B4D9-6B77-4868-9383-71A97F8F0353")>
Public Enum enuSectorPlacement
	enuAuto = 0
	enuMaxRows
	enuMaxCols
End Enum
