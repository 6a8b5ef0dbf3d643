''' <summary>
''' Bit values, so buttons pressed together add, e.g. left plus right = 3.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("0E4D7818-5000-4754-BB5C-0C291FC2F74A")> _
Public Enum enuMouseButtons

    'Equivalent to vb vbLeftButton
    enuLeftButton = 1

    'Equivalent to vb vbRightButton
    enuRightButton = 2
    'Equivalent to vb vbMiddleButton
    enuMiddleButton = 4
End Enum
