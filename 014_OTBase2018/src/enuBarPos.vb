' Marks a position within a bar: left is 0, middle is 1, right is 2.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("A8E6E3C4-4CB2-465E-BB8A-942AC6A37AF2")> _
Public Enum enuBarPos
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum
