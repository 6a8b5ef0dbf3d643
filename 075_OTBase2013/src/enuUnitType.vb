' Unit kinds starting at 1, so Return is 2 and 0 names no member.
Option Explicit On

<System.Runtime.InteropServices.Guid("A05AE6B1-3E2B-4323-8F57-A3DBDAA4EC73")> _
Public Enum enuUnitType
    enuUnitPrice = 1
    enuUnitReturn
End Enum
