' Bar fields open through open interest, 1 to 6; -1 is invalid and 0 unused.
Imports System.Runtime.InteropServices

<Guid("07753A18-C28C-46FE-9C6D-B0BE51F5331E")> Public Enum enuPrice
  enuInvalid = -1
  enuOpen = 1
  enuHigh = 2
  enuLow = 3
  enuClose = 4
  enuVolume = 5
  enuOpenInterest = 6
End Enum
