' Declares a GUID-tagged enumeration for COM interop, with fixed values zero through four.
Imports System.Runtime.InteropServices
<Guid("38C0D212-69B9-41AE-A553-3CB5EADCF350")> _
Public Enum enuScanList
  enuScanListAll = 0
  enuScanListCurrent = 1
  enuScanListMySymbols = 2
  enuScanListSpecific = 3
  enuScanListFocusList = 4
End Enum
