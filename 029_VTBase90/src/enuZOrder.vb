' Four stacking levels with explicit values, from back (0) to the frontmost, 3.
Option Explicit On


<System.Runtime.InteropServices.Guid("8F28B7B9-A12E-453B-BBB4-7355CBFFA9F4")> _
Public Enum enuZOrder
    enuZOrderBack = 0
    enuZOrderMiddle = 1
    enuZOrderFront = 2
    enuZOrderFrontFront = 3
End Enum
