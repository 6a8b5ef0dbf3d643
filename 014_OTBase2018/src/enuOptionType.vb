''' <summary>
''' Kinds of option series, with zero meaning unknown and four kinds numbered 1 to 4.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("BBF4A8D9-AE69-47B3-BC6B-5258F3E8529F")> _
Public Enum enuOptionType
    enuUnknown = 0
    enuWeekly = 1
    enuRegular = 2
    enuQuarterly = 3
    enuIntraWeek = 4
End Enum
