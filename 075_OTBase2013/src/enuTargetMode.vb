' Target modes 0 to 3; None is 0, the value an unset variable holds.
Option Explicit On

<System.Runtime.InteropServices.Guid("CC7D8D8E-923D-42C3-AD13-3776A9B43C51")> _
Public Enum enuTargetMode
    enuNone = 0
    enuLong
    enuShort
    enuAuto
End Enum
