' Target direction mode: none 0, long 1, short 2, or auto 3.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("46B0EAEA-BAC0-445A-8134-9BE4D830CA60")>
Public Enum enuTargetMode
	enuNone
	enuLong
	enuShort
	enuAuto
End Enum
