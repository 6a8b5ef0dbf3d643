' Declares COM-visible enums for symbol lock scope, the trigger for modeling data updates, and the
' handling of higher timeframes.
Imports System.Runtime.InteropServices

<GuidAttribute("B15B4FA9-2702-447B-9A66-A8BAFE517DEC")>
Public Enum enuLockType
    enuLockSymbolCurrent = 0
    enuLockSymbolSector = 1
    enuLockSymbolGroup = 2
    enuLockSymbolSubGroup = 3
    enuLockSymbolIndex = 4
    enuLockSymbolSymbol = 5
End Enum

<GuidAttribute("E6086431-48C4-45B0-975F-A85A0933746A")>
Public Enum enuModelingDataUpdate
    ''' <summary>
    ''' enuInvalid takes 0, so the valid choices here and in enuHigherTimeframesMethod are 1 to 3.
    ''' </summary>
    enuInvalid
    enuOnFirstUse
    enuOpenProfile
    enuManual
End Enum

<GuidAttribute("BE61CBE7-F0F2-45CD-B0CC-2E3C36A3AFA9")>
Public Enum enuHigherTimeframesMethod
    enuInvalid
    enuAlign
    enuUsePreviousBar
    enuUseCurrentBar
End Enum
