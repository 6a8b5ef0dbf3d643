' Signal alert direction: both 0, long only 1, or short only 2.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("F62864F8-824D-4D56-97A0-E28F1EA97FF3")>
Public Enum enuSignalAlertDirections
	Both = 0
	SigLong = 1
	SigShort = 2
End Enum
