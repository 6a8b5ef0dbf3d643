' Pivot kind to match: peak 0, valley 1, or any 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("96B94436-EE33-4ACD-B734-DC7B66305959")>
Public Enum enuPivotPointType
	enuPeak
	enuValley
	enuAny
End Enum
