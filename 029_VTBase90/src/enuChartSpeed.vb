''' <summary>
''' Four chart analysis choices numbered 1 to 4; zero matches no member.
''' </summary>
<System.Runtime.InteropServices.Guid("742CC5E9-AF8D-4857-B25F-B2A0485C97D4")> _
Public Enum enuChartSpeed
    enuAnalyzeEntireChart = 1
    enuVoteLineOnly = 2
    enuCacheSignals = 3
    enuFocusListSignalOnly = 4
End Enum
