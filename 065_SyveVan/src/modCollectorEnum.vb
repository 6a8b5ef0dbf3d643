Imports System.Runtime.InteropServices
<Guid("38C0D212-69B9-41AE-A553-3CB5EADCF350")> _
Public Enum enuScanList
  enuScanListAll = 0
  enuScanListCurrent = 1
  enuScanListMySymbols = 2
  enuScanListSpecific = 3
  enuScanListFocusList = 4
End Enum

<Guid("270A5EA3-EE84-4B37-9023-8A8D134DAAD0")> _
Public Enum enuBaseDataType
  ''' <summary>
  ''' Members after enuBDInvalid count from 0 (enuBDDate) to 7 (enuBDVolume).
  ''' </summary>
  enuBDInvalid = -1
  enuBDDate
  enuBDTime
  enuBDOpen
  enuBDHigh
  enuBDLow
  enuBDClose
  enuBDPrice
  enuBDVolume
End Enum
