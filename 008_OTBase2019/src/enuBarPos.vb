' Left, middle or right position within a bar, valued 0, 1 and 2.
Imports System.Runtime.InteropServices

<Guid("0AADD303-7CEB-4CAC-8B6C-8DCE7F6466D1")> _
Public Enum enuBarPos
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum
