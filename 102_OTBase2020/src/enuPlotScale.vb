' Which scale a plot uses: custom 0, price 1, or volume 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("F28FE599-5287-44B0-9E87-D630B852E496")>
Public Enum enuPlotScale
	enuPlotScaleCustom
	enuPlotScalePrice
	enuPlotScaleVolume
End Enum
