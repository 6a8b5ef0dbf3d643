' Indexes the properties of an out-of-range drawing. As a Short enum with no explicit values,
' members run from 0 (style) to 12 (graph points).
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("3A13A258-0CA6-422F-B8D9-772F88FF2FC2")>
Public Enum enuOutRangeProp As Short
	enuLinePropStyle
	enuLinePropWidth
	enuLinePropColor
	enuLinePropDate1
	enuLinePropDate2
	enuLinePropPrice1
	enuLinePropPrice2
	enuLinePropPriceR1
	enuLinePropPriceR2
	enuLinePropTag
	enuLinePropAlert
	enuLinePropAlertEnabled
	enuGraphPoints
End Enum
