' Price-record field codes; enuBDInvalid is -1, so enuBDDate through enuBDVolume run 0 to 7.
Imports System.Runtime.InteropServices

<Guid("270A5EA3-EE84-4B37-9023-8A8D134DAAD0")> _
Public Enum enuBaseDataType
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
