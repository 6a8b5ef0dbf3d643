' Profile mode: EOD 0, RT 1, test 2, or -1 invalid.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("7DE38FDC-38FF-4DCA-A986-E3747C44C4C8")>
Public Enum enuProfileMode
	enuInvalid = -1
	enuEOD
	enuRT
	enuTest
End Enum
