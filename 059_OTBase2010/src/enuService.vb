' Data service flags 1, 2 and 4; All is 65535, every bit of the low 16 set.
Imports System.Runtime.InteropServices

<Guid("0456751D-2287-4A7D-B92E-7580EE950D7D")> Public Enum enuService
  enuServiceQuotes = 1
  enuServiceIntraday = 2
  enuServiceHistorical = 4
  enuServiceAll = 65535
End Enum
