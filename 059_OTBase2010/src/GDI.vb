' Declares key, mouse button and mouse pointer code enumerations, each with a fixed interop Guid.
Imports System.Runtime.InteropServices
<Guid("6D3C971F-DBB6-4B2F-B00C-BB0ADC9CCC61")> _
Public Enum enuKeyMasks
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<Guid("A4E230B9-6B0F-43FC-BDBB-267B8E66FF9B")> _
Public Enum enuMouseButtons
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

<Guid("12F3B497-097B-43C2-A68F-276A352E7161")> _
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
