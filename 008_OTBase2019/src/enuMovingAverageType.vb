' Moving average kinds numbered 1 to 4: SMA, EMA, DEMA and TEMA.
Imports System.Runtime.InteropServices

<Guid("C0832A9F-6804-4EB7-B793-0FC00BB67A01")> _
Public Enum enuMovingAverageType
    enuMovingAverageTypeSMA = 1
    enuMovingAverageTypeEMA = 2
    enuMovingAverageTypeDEMA = 3
    enuMovingAverageTypeTEMA = 4
End Enum
