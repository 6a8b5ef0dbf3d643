' Says whether a test period floats or stays fixed, as 0 or 1.
Imports System.Runtime.InteropServices

<Guid("EB38E8E5-8C56-4CA9-AB75-B2053914DFFF")> Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating = 0
    enuTestPeriodTypeFixed = 1
End Enum
