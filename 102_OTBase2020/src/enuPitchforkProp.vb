' Indexes a pitchfork drawing's properties from 0 (width) to 9 (tag), with three date and price
' anchor pairs at 3 to 8.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("2FDFAD31-44DE-45EF-B017-53B878DF03F7")>
Public Enum enuPitchforkProp
	enuLinePropLineWidth
	enuLinePropLineColor
	enuLinePropLinetyle
	enuLinePropDate1
	enuLinePropDate2
	enuLinePropDate3
	enuLinePropPrice1
	enuLinePropPrice2
	enuLinePropPrice3
	enuLinePropTag
End Enum
