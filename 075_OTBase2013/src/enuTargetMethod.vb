' Target methods numbered 0 to 3, with Fibonacci as the zero value.
Option Explicit On

<System.Runtime.InteropServices.Guid("3F26FA87-A499-4D02-B6DC-A63C2CAB10EF")> _
Public Enum enuTargetMethod
    enuTargetFibonacci = 0
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum
