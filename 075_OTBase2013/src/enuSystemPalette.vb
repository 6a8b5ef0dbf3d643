' Seven palette choices numbered 0 to 6 in declaration order, green first and blue last.
Option Explicit On

<System.Runtime.InteropServices.Guid("0F54C604-ED8F-4103-A2DD-F86DC48A430C")> _
Public Enum enuSystemPalette
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple
    enuSystemPaletteDarkRed
    enuSystemPaletteDarkGrey
    enuSystemPaletteBrightRed
    enuSystemPaletteWhite
    enuSystemPaletteBlue
End Enum
