''' <summary>
''' Modifier keys as bits 1, 2 and 4, combinable with Or.
''' </summary>
<System.Runtime.InteropServices.Guid("E97048A2-823A-48DD-B4A7-E720EC984F08")> _
Public Enum enuKeyMasks
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum
