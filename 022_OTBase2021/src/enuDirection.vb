' Declares a COM-visible two-way direction, with down as 0 and up as 1.
Imports System.Runtime.InteropServices

<GuidAttribute("23734399-40B5-4259-8A91-7037B1F6E63B")>
Public Enum enuDirection
    enuDirectionDown
    enuDirectionUp
End Enum
