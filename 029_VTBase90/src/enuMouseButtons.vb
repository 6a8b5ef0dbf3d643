''' <summary>
''' Mouse buttons as bits 1, 2 and 4, combinable with Or.
''' </summary>
<System.Runtime.InteropServices.Guid("B927071B-CBA9-44A8-88F4-CB1EEB2B535B")> _
Public Enum enuMouseButtons
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum
