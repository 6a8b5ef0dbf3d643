<System.Runtime.InteropServices.GuidAttribute("F6053FF5-6F25-4B65-9CD1-BC5DA4307D9A")> _
Public Enum enuEventPriority
    ''' <summary>
    ''' Min, Highest and Priority0 all equal 0, and None, Lowest and Max all equal 1.
    ''' </summary>
    enuPriorityMin = 0
    enuPriorityHighest = 0 ' "you should never see this"
    enuPriority0 = enuEventPriority.enuPriorityHighest
    enuPriorityNone = 1 ' update any other statment line that has ' then update this one
    enuPriorityLowest = enuEventPriority.enuPriorityNone
    enuPriorityMax = enuEventPriority.enuPriorityNone ' "you should never see this"

End Enum
