' Higher-timeframe handling, 1 to 4, with enuInvalid as the zero default.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("9CD94D40-7AC4-41ae-831A-E569E0F6EC44")> Public Enum enuHigherTimeframesMethod
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar
    enuUseCurrentBar
    enuUsePreviousBarNative
End Enum
