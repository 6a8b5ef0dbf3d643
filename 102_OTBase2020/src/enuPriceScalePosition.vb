' Side of the chart for the price scale: right 0 or left 1.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("7A8CACA1-B5E7-4556-A134-B356F8C85850")>
Public Enum enuPriceScalePosition
	enuPriceScaleRight
	enuPriceScaleLeft
End Enum
