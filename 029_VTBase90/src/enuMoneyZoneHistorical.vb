''' <summary>
''' Historical 0, current 1 or all 2; a default 0 means historical.
''' </summary>
<System.Runtime.InteropServices.Guid("D8338D2B-324B-47CE-84DD-840BE97BF8A4")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical = 0
    enuCurrent = 1
    enuAll = 2
End Enum
