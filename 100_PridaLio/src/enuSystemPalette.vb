' Lists seven named palette colours by index 0 to 6. The numbers are indexes, not RGB values.
Imports System.Runtime.InteropServices

<Guid("FF9CEE6F-DBC1-4E37-A165-12D51B61767A")> Public Enum enuSystemPalette
    enuSystemPaletteGreen = 0
    enuSystemPaletteBrightPurple = 1
    enuSystemPaletteDarkRed = 2
    enuSystemPaletteDarkGrey = 3
    enuSystemPaletteBrightRed = 4
    enuSystemPaletteWhite = 5
    enuSystemPaletteBlue = 6
End Enum
