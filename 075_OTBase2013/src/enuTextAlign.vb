' Text alignment flags; Left, Top and NoUpdateCP all equal 0.
Option Explicit On

<System.Runtime.InteropServices.Guid("9F2FDFF3-F630-44DB-9AC4-A4503B451683")> _
Public Enum enuTextAlign

    enuTextAlignLeft = 0
    enuTextAlignRight = 2
    enuTextAlignCenter = 6
    enuTextAlignTop = 0
    enuTextAlignBottom = 8
    ''' <summary>
    ''' 24 contains the Bottom bit 8.
    ''' </summary>
    enuTextAlignBaseLine = 24
    enuTextAlignNoUpdateCP = 0
    enuTextAlignUpdateCP = 1

End Enum
