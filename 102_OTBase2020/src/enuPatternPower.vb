' Pattern power levels: -1 defers to the toolbar setting, 0 is off, and Power1 to Power5 take 1 to
' 5.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("8A3C9629-07E8-4BA6-A358-329076EEDF5C")>
Public Enum enuPatternPower
	enuPatternPowerToolbarDefined = -1
	enuPatternPowerOff
	enuPatternPower1
	enuPatternPower2
	enuPatternPower3
	enuPatternPower4
	enuPatternPower5
End Enum
