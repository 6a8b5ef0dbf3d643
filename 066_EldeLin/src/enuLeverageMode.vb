' Leverage modes: -1 invalid, 0 not set, then 1 and 2.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("B0227E07-A000-4BC3-A353-596BC47F2E80")> Public Enum enuLeverageMode
    enuInvalid = -1
    enuNotSet = 0
    enuIncreaseNumberOfTrades = 1
    enuIncreaseTradeSize = 2
End Enum
