' Chooses peaks (0), valleys (1) or either kind (2) when pivot points are sought.
Imports System.Runtime.InteropServices

<Guid("FB657B20-8B4A-4412-959D-718C72966925")> Public Enum enuPivotPointType
  enuPeak = 0
  enuValley = 1
  enuAny = 2
End Enum
