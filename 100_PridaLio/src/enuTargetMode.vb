' Sets the trade direction for targets: none, long, short or auto.
Imports System.Runtime.InteropServices

<Guid("29F071DB-6DAE-498A-A671-022E46E7922A")> Public Enum enuTargetMode
    enuNone = 0
    enuLong = 1
    enuShort = 2
    enuAuto = 3
End Enum
