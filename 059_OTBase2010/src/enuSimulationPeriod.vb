Imports System.Runtime.InteropServices

<Guid("CA4170EE-76DD-4096-9B13-B51F8291A08C")> Public Enum enuSimulationPeriod
  enuBackTest = 0
  enuForwardTest = 1
  ''' <summary>
  ''' enuBoth (2) is its own value, not BackTest Or ForwardTest (0 Or 1 = 1).
  ''' </summary>
  enuBoth = 2
  enuDateRange = 3 '' 2/21/2023: added figured a date range option would be useful.
End Enum
