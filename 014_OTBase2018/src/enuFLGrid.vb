''' <summary>
''' Grid identifiers, each a single-bit power of two, so several combine with Or into one mask.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("2B072654-D322-4C1F-81F0-5B47D8682FEE")> _
Public Enum enuFLGrid
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum
