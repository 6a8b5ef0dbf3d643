' Price fields of a bar, from open 1 through adjusted close 7, with -1 invalid.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("765FCD23-518E-4BDE-A389-6E664F5E18DA")>
Public Enum enuPrice
	enuInvalid = -1
	enuOpen = 1
	enuHigh
	enuLow
	enuClose
	enuVolume
	enuOpenInterest
	enuAdjustedClose
End Enum
