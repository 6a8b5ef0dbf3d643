''' <summary>
''' Two priority levels under several aliases: 0 is highest and 1 is lowest.
''' </summary>
<System.Runtime.InteropServices.Guid("0F2C08A6-AB0D-43b5-8276-7509D6B45394")> _
Public Enum enuEventPriority
    enuPriorityMin = 0
    enuPriorityHighest = 0
    enuPriority0 = 0

    'reserved for priority display
    enuPriorityNone

    enuPriorityLowest = 1
    enuPriorityMax = 1

End Enum
