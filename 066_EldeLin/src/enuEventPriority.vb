' Priorities where 0 is highest and 1 lowest; several names alias each value.
Option Explicit On
Option Strict On
<System.Runtime.InteropServices.Guid("B1DCC656-0043-4538-9219-EA55362A205F")> Public Enum enuEventPriority
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0
    enuPriorityNone = 1
    enuPriorityLowest = 1
    enuPriorityMax = 1
End Enum
