' Text alignment flags with the same values as the Windows GDI TA_ constants. Left, top and
' no-update-current-position all equal 0, so test for bits rather than comparing for equality.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("4BF861D5-EC02-425D-B88F-238A335E44CC")>
Public Enum enuTextAlign
	enuTextAlignLeft = 0
	enuTextAlignRight = 2
	enuTextAlignCenter = 6
	enuTextAlignTop = 0
	enuTextAlignBottom = 8
	enuTextAlignBaseLine = 24
	
	enuTextAlignNoUpdateCP = 0
	enuTextAlignUpdateCP = 1
End Enum
