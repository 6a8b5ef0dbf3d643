''' <summary>
''' Money zone data choices, numbered 0 to 2 in declared order.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("7C944145-4052-43F4-8B4B-1A46C993EDF9")> _
Public Enum enuMoneyZoneHistorical
    enuHistorical
    enuCurrent
    enuAll
End Enum
