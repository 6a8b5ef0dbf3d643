' Raster drawing modes numbered 1 to 16 in the same order as the Windows GDI R2_ binary raster
' operations, from black through copy pen to white.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("DBB9B6E2-9700-4114-A66B-2BC8027765EB")>
Public Enum enuPCDDrawMode
	enuDrawBlack = 1
	enuDrawNotMergePen
	enuDrawMaskNotPen
	enuDrawNotCopyPen
	enuDrawMaskPenNot
	enuDrawNot
	enuDrawXorPen
	enuDrawNotMaskPen
	enuDrawMaskPen
	enuDrawNotXorPen
	enuDrawNop
	enuDrawMergeNotPen
	enuDrawCopyPen
	enuDrawMergePenNot
	enuDrawMergePen
	enuDrawWhite
End Enum
