' Column classes 0 to 7, and grid kinds as single-bit values.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("FE283B75-C689-4642-A85D-7882E44D6FA6")> Public Enum enuFLColumnClass
    enucolumnClassNone
    enuColumnClassVisual
    enuColumnClassProfile
    enuColumnClassDatabase
    enuColumnClassIntraday
    enuColumnClassMTSignal
    enuColumnClassOmniVest
    enuColumnClassCysaTro
End Enum

<Guid("0A8CD802-9C3B-429A-A1FD-63664AED7A95")> Public Enum enuFLGrid

    ''' <summary>
    ''' Powers of two, so grids combine with Or into a mask; all six together give 63.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum
