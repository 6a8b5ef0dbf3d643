' Pattern direction codes, all negative: long from -1 to -3, short from -4 to -6, then none and
' both.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("EF1CB1DC-9935-43D8-AB19-4B9E86074161")>
Public Enum enuPatternDirection
	enuLongCurrent = -1
	enuLongRecent = -2
	enuLongDistant = -3
	enuShortCurrent = -4
	enuShortRecent = -5
	enuShortDistant = -6
	enuNone = -7
	enuBoth = -8
End Enum
