''' <summary>
''' Scope a symbol lock applies to, numbered from zero in declared order.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("61C70E2F-4AA6-4950-8339-1B344FE64184")> _
Public Enum enuLockType

    enuLockSymbolCurrent
    enuLockSymbolSector

    enuLockSymbolGroup
    enuLockSymbolSubGroup
    enuLockSymbolIndex
    enuLockSymbolSymbol

End Enum
