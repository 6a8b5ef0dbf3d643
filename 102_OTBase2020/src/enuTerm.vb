' Term length: none -1, short 0, medium 1, or long 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("2470995B-88D3-4251-A858-BB6D416EF051")>
Public Enum enuTerm
	enuTermNone = -1
	enuTermShort
	enuTermMedium
	enuTermLong
End Enum
