' Named system colors numbered from 0 (green) to 6 (blue) in declaration order.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("215C0A69-EFCC-45BF-8CA0-748331066762")>
Public Enum enuSystemPalette
	enuSystemPaletteGreen
	enuSystemPaletteBrightPurple
	enuSystemPaletteDarkRed
	enuSystemPaletteDarkGrey
	enuSystemPaletteBrightRed
	enuSystemPaletteWhite
	enuSystemPaletteBlue
End Enum
