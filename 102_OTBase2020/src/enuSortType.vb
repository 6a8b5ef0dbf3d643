' Names three data kinds, numbered 0 to 2 by default.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("B71D4624-78F0-4B27-AC0C-DCE1294CFF8C")>
Public Enum enuSortType
	enuDataSingle
	enuDataInteger
	enuDataString
End Enum
