' Test period that floats (0) or stays fixed (1).
Imports System.Runtime.InteropServices

<Guid("462272E8-97C6-435D-8E4A-BA4DFB4B1062")> Public Enum enuTestPeriodType
  enuTestPeriodTypeFloating = 0
  enuTestPeriodTypeFixed
End Enum
