' Seven palette colours with implicit values 0 (green) through 6 (blue); reordering renumbers
' them.
Imports System.Runtime.InteropServices

'palettes put in metastock bullpowerPROFIT format.
<Guid("25496290-46F4-4164-964A-C719BCCAF8AA")> Public Enum enuSystemPalette
  enuSystemPaletteGreen
  enuSystemPaletteBrightPurple
  enuSystemPaletteDarkRed
  enuSystemPaletteDarkGrey
  enuSystemPaletteBrightRed
  enuSystemPaletteWhite
  enuSystemPaletteBlue
End Enum
