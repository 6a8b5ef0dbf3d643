' Four notify priority levels from 0 to 3, with enuHighest1 carrying the largest value.
Option Explicit On


<System.Runtime.InteropServices.Guid("367912E8-C562-4603-921E-AF8387C6F229")> _
Public Enum enumNotifyPriority
    enuLowest = 0
    enuMedium = 1
    enuHighest2 = 2
    enuHighest1 = 3
End Enum
