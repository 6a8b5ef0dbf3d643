<System.Runtime.InteropServices.GuidAttribute("DEBFC2F0-A7F9-4E76-9D60-28FCBFEA40F3")> _
Public Enum enuLineStyle

    ' Constants to differentiate support lines
    ' These constants are purposely aligned with vb line styles
    enuLineStyleFirst = 0
    ''' <summary>
    ''' First and Last alias Solid (0) and DashDotDot (4), so a loop from First to Last visits five
    ''' styles.
    ''' </summary>
    enuLineStyleSolid = 0
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    ' Constants to differentiate retracement lines
    enuLineStyleDashDotDot = 4
    'Tag on new enu###Style
    enuLineStyleLast = 4

End Enum
