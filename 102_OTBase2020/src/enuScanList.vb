' Which symbols a scan covers, from all (0) to the focus list (4).
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("ACBE7C10-9B1A-4BDB-B37C-4531BB07A0FB")>
Public Enum enuScanList
	enuScanListAll = 0
	enuScanListCurrent = 1
	enuScanListMySymbols = 2
	enuScanListSpecific = 3
	enuScanListFocusList = 4
End Enum
