''' <summary>
''' When modeling data is refreshed: 1 to 3, with 0 invalid.
''' </summary>
<System.Runtime.InteropServices.Guid("BD7E29B0-4481-4512-AA9A-909105FBC51C")> _
Public Enum enuModelingDataUpdate
    enuInvalid = 0
    enuOnFirstUse = 1
    enuOpenProfile = 2
    enuManual = 3
End Enum
