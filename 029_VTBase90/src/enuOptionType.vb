''' <summary>
''' Option cycles 1 to 3, with 0 unknown.
''' </summary>
<System.Runtime.InteropServices.Guid("2F874079-F98C-4D49-92F9-3C0FAD485E21")> _
Public Enum enuOptionType
    enuUnknown = 0
    enuWeekly = 1
    enuRegular = 2
    enuQuarterly = 3
End Enum
