' Trade direction; enuBoth equals enuShorts Or enuLongs (1 Or 2 = 3).
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("F159CF53-138A-4905-A95C-8C9B93B42AB0")> _
Public Enum enuTradeTypes
	enuShorts = 1
	enuLongs = 2
	enuBoth = 3
End Enum
