''' <summary>
''' Grid kinds as powers of two, so several can be combined into one value with Or.
''' </summary>
<System.Runtime.InteropServices.Guid("114BA9E8-A510-47B3-99BD-F5ED374867D0")> _
Public Enum enuFLGrid
    ' grids:
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum
