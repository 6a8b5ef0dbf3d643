' Unit choice of price or return; enuUnitReturn is implicitly 2.
Option Strict Off
Option Explicit On
<Runtime.InteropServices.Guid("063A2EE1-11C0-46AE-BE0C-46A6FD5A42E9")> _
Public Enum enuUnitType
	enuUnitPrice = 1
	enuUnitReturn
End Enum
