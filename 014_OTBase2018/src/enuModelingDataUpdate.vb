<System.Runtime.InteropServices.GuidAttribute("BDDBEAFF-7B64-4D0F-AFC3-78665D366946")> _
 Public Enum enuModelingDataUpdate

    ''' <summary>
    ''' Zero marks an unset choice; the valid settings are 1 to 3, checked before use.
    ''' </summary>
    enuInvalid = 0

    ''' <summary>
    ''' check upon first attempt to access modeling data from any user entity
    ''' </summary>
    enuOnFirstUse = 1

    ''' <summary>
    ''' check every time an existing profile is opened from the open profile
    ''' browser
    ''' </summary>
    enuOpenProfile = 2

    ''' <summary>
    ''' not available
    ''' </summary>
    enuManual = 3
End Enum
