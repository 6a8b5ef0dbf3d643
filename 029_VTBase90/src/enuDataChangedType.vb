''' <summary>
''' Kinds of data change notice, 1 to 5 with no zero member; the PC variants are distinct values.
''' </summary>
<System.Runtime.InteropServices.Guid("E83E4DC4-2E11-4055-BE83-1387D6EC77F9")> _
Public Enum enuDataChangedType

    enuRTData_SeizeDPUsage = 1
    enuRTData_DPChanged = 2
    enuRTData_ReduceBarsPC = 3
    enuRTData_StatusChanged = 4
    enuRTData_StatusChangedPC = 5

End Enum
