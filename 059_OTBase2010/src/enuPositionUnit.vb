' Sizes a position in dollars (0) or shares (1), values implicit.
Imports System.Runtime.InteropServices

<Guid("BE955E1A-F364-4A7F-B579-8C49E751A464")> Public Enum enuPositionUnit
  enuDollars
  enuShares
End Enum
