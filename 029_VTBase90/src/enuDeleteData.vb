''' <summary>
''' Records by count, records past a date, or everything; 0 is the count choice.
''' </summary>
<System.Runtime.InteropServices.Guid("88B79DC9-A7DD-411D-804D-2713D35030B9")> _
Public Enum enuDeleteData
    enuDeleteNRecords = 0
    enuDeletePastDate = 1
    enuDeleteAll = 2
End Enum
