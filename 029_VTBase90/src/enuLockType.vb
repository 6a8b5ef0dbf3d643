''' <summary>
''' Lock scopes numbered implicitly 0 to 5, with Current at 0.
''' </summary>
<System.Runtime.InteropServices.Guid("638E185E-337E-4CAE-911D-F2AA34AF9A2A")> _
Public Enum enuLockType
    enuLockSymbolCurrent
    enuLockSymbolSector
    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol
End Enum
