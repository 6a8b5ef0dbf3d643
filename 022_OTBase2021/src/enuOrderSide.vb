' Order side and role codes with fixed Guids; 0 means none, and Both (3) equals Long Or Short
' bitwise.
Imports System.Runtime.InteropServices

<Guid("429AC114-BE4D-4BDA-B48A-C9E3B8394205")> Public Enum enuOrderSide
    enu_None = 0
    enu_Long = 1
    enu_Short = 2
    enu_Both = 3
End Enum

<Guid("61EF0537-47F8-4A2B-A667-B5D00FEF02CB")> Public Enum enuOrderRole
    enu_RoleNone = 0
    enu_Open = 1
    enu_Close = 2
End Enum
