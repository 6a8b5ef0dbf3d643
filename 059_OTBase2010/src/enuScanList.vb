' Which symbol list a scan covers, 0 (all) to 4 (focus list).
Imports System.Runtime.InteropServices

<Guid("9906591A-5960-4EF4-987A-48FA5547AF8F")> Public Enum enuScanList
  enuScanListAll = 0
  enuScanListCurrent = 1
  enuScanListMySymbols = 2
  enuScanListSpecific = 3
  enuScanListFocusList = 4
End Enum
