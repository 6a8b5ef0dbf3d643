' Declares a two-value direction code: Down is 0 and Up is 1.
Imports System.Runtime.InteropServices
<Guid("4EBD3BC8-A09F-4CF5-B845-58A954868525")> _
Public Enum enuDirection
    enuDirectionDown = 0
    enuDirectionUp = 1
End Enum
