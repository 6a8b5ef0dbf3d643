<System.Runtime.InteropServices.GuidAttribute("FF439523-3C63-4874-87D5-B6BFF0972411")> _
Public Enum enuKeyMasks
    ''' <summary>
    ''' Bit flags, so held modifiers add, e.g. Shift plus Ctrl = 3.
    ''' </summary>
    enuShiftMask = 1I ' Equivalent to vb vbShiftMask
    enuCtrlMask = 2I ' Equivalent to vb vbCtrlMask
    enuAltMask = 4I ' Equivalent to vb vbAltMask
End Enum
