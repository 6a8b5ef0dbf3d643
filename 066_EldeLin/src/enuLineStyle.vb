' Line styles 0 to 4; enuLineStyleFirst and enuLineStyleLast alias the two ends for range checks.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("28804C8E-7327-4550-A58D-6EEFAA1A900F")> Public Enum enuLineStyle

  enuLineStyleFirst = 0
  enuLineStyleSolid = enuLineStyleFirst
  enuLineStyleDash
  enuLineStyleDot
  enuLineStyleDashDot
  enuLineStyleDashDotDot
  enuLineStyleLast = enuLineStyleDashDotDot

End Enum
