''' <summary>
''' Five data-change notification kinds with explicit values 1 to 5, so 0 names none of them.
''' </summary>
<System.Runtime.InteropServices.Guid("44ECA519-701C-4907-8E98-D53DE8718538")> _
Public Enum enuDataChangedType
    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5
End Enum
