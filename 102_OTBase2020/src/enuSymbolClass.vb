' Symbol class bit flags 1, 2, 4 and 8, which can be combined; 0 is invalid.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("80D91E44-0E64-4D01-9419-9FA8707B9769")>
Public Enum enuSymbolClass
	enuInvalid = 0
	enuDefault = 1
	enuGroup = 2
	enuETF = 4
	enuOptionable = 8
End Enum
