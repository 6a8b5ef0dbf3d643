' Pattern strength levels 1 to 5, with 0 turning patterns off and -1 deferring to the toolbar
' setting.
Imports System.Runtime.InteropServices

<Guid("97D1A8D6-73C3-4A8E-9060-47CEE0B720D0")> Public Enum enuPatternPower
  enuPatternPowerToolbarDefined = -1
  enuPatternPowerOff = 0
  enuPatternPower1 = 1
  enuPatternPower2 = 2
  enuPatternPower3 = 3
  enuPatternPower4 = 4
  enuPatternPower5 = 5
End Enum
