' Data service bit flags 1, 2 and 4. All is 65535, which sets every one of the low sixteen bits.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("D4C8D58F-839D-49BB-9E69-7C5E1D51297F")>
Public Enum enuService
	enuServiceQuotes = 1
	enuServiceIntraday = 2
	enuServiceHistorical = 4
	enuServiceAll = 65535
End Enum
