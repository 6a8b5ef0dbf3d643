' Slots of a chart color palette, numbered 0 to 30 in declaration order. They cover price, volume,
' scales, background, grid, the five system plots (10 to 14), signals, drawings, and system entry
' and exit marks.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("45F2AECD-4DAB-4B46-BD71-E64C71E53A71")>
Public Enum enuPCDPalette
	enuPalPrice
	enuPalVolume
	enuPalScale
	enuPalScaleText
	enuPalBackground
	enuPalGridlines
	enuPalAsstlines
	enuPalAsstbuytag
	enuPalAsstselltag
	enuPalOverlayplot
	enuPalSysplot1
	enuPalSysplot2
	enuPalSysplot3
	enuPalSysplot4
	enuPalSysplot5
	enuPalBorder
	enuPalSigLong
	enuPalSigShort
	enuPalSigExit
	enuPalSidTxt
	enuPalSidTxtSel
	enuPalPcdMarkBT
	enuPalGraphText
	enuPalGraphLine
	enuPalGraphAlert
	enuPalGraphEights
	enuPalSysGenEntry
	enuPalSysGenExit
	enuPalSysConfirmEntry
	enuPalSysConfirmExit
	enuPalSysBlue
End Enum
