' Symbol lock scopes with explicit values 0 to 5, where the current symbol is 0.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("65716AB5-995F-431B-8365-5ED8998731E0")> Public Enum enuLockType

  enuLockSymbolCurrent = 0
  enuLockSymbolSector = 1
  enuLockSymbolGroup = 2
  enuLockSymbolSubGroup = 3
  enuLockSymbolIndex = 4
  enuLockSymbolSymbol = 5

End Enum
