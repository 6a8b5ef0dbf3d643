' Time resolutions from year (0) down to day (4).
Imports System.Runtime.InteropServices

<Guid("F1BC350D-9538-4FBF-B7B3-248CECE47310")> _
Public Enum enuResolution
    enuResolutionYear
    enuResolutionQuarter
    enuResolutionMonth
    enuResolutionWeek
    enuResolutionDay
End Enum
