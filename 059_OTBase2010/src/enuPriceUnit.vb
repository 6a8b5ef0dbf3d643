' Unit for a price distance: none (0), ATR (1), percent (2), points (3).
Imports System.Runtime.InteropServices

<Guid("A4050E5C-183F-4484-B38F-BDD5F5DE6BC9")> Public Enum enuPriceUnit
  enuPriceUnitNone
  enuPriceUnitATR
  enuPriceUnitPercent
  enuPriceUnitPoints
End Enum
