''' <summary>
''' Members are listed out of value order, but each value is explicit, so reordering the lines is
''' harmless. Each number must stay equal to its matching VB cursor constant.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("1B2CE11A-9122-49EB-A76A-82B762B91D6C")> _
Public Enum enuMousePointers

    'Equivalent to vb vbArrow
    enuArrow = 1

    'Equivalent to vb vbArrowHourglass
    enuArrowHourGlass = 13

    'Equivalent to vbArrowQuestion
    enuArrowQuestion = 14

    'Equivalent to vb vbCrosshair
    enuCrossHair = 2

    'Equivalent to vb vbCustom
    enuCustom = 99

    'Equivalent to vb vbDefault
    enuDefault = 0

    'Equivalent to vb vbHourglass
    enuHourGlass = 11

    'Equivalent to vb vbIbeam
    enuIBeam = 3

    'Equivalent to vb vbIccPointer
    enuIconPointer = 4

    'Equivalent to vb vbNoDrop
    enuNoDrop = 12

    'Equivalent to vb vbSizeAll

    enuSizeAll = 15

    'Equivalent to vbSizeNESW
    enuSizeNESW = 6
    'Equivalent to vb vbSizeNS
    enuSizeNS = 7
    'Equivalent to vb vbSizeNWSE
    enuSizeNWSE = 8
    'Equivalent to vb vbSizePointer
    enuSizePointer = 5
    'Equivalent to vb vbSizeWE
    enuSizeWE = 9
    'Equivalent to vb vbUpArrow
    enuUpArrow = 10
End Enum
