Imports System.Runtime.InteropServices

''' <summary>
''' Implicitly numbered 0 to 3, so Highest2 is 2 and ranks below Highest1 at 3.
''' </summary>
<Guid("A23340CF-FEE8-45FD-B7F9-5BA24A3602B2")> Public Enum enumNotifyPriority
    enuLowest
    enuMedium
    enuHighest2
    enuHighest1
End Enum
