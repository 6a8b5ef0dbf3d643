''' <summary>
''' Three timeframe alignment choices, 1 to 3, with 0 invalid.
''' </summary>
<System.Runtime.InteropServices.Guid("6BD760F1-BDF2-42D2-8B2F-AA7AD15971A3")> _
Public Enum enuHigherTimeframesMethod
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum
