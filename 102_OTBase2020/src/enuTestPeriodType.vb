' Test period type: floating 0 or fixed 1.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("C3ABBA47-37C2-4288-B003-AD71A7178F0E")>
Public Enum enuTestPeriodType
	enuTestPeriodTypeFloating
	enuTestPeriodTypeFixed
End Enum
