''' <summary>
''' Five line styles 0 to 4. First and Last alias Solid (0) and DashDotDot (4), bounding the range.
''' </summary>
<System.Runtime.InteropServices.Guid("DAE77408-1830-4096-B9FF-B54D7814CA8F")> _
Public Enum enuLineStyle
    enuLineStyleFirst = 0
    enuLineStyleSolid = 0
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = 4
End Enum
