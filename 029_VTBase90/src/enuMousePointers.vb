''' <summary>
''' Cursor shapes listed out of numeric order. Their values still run 0 to 15 without gaps, plus 99
''' for a custom cursor.
''' </summary>
<System.Runtime.InteropServices.Guid("467C18B8-BF14-44A5-99D7-C57C8C37D9D9")> _
Public Enum enuMousePointers
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
End Enum
