''' <summary>
''' Priorities numbered 0 to 3: Lowest, Medium, Highest2, then Highest1 at 3.
''' </summary>
<System.Runtime.InteropServices.Guid("742014DC-AF96-49E4-9944-2E121F46FD0E")> _
Public Enum enumNotifyPriority
    enuLowest = 0
    enuMedium
    enuHighest2
    enuHighest1
End Enum
