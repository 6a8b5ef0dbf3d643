' Bit flags for conditions a process requires. ALL is 15, the first four flags combined; the flags
' from 16 up stay outside it.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("C9870EB1-CBE9-4A5C-BFA9-05E6D61B6F02")>
Public Enum enuProcessRequire
	None = 0
	NotInDataEvent = 1
	NotInAnalysisEvent = 2
	SameProfile = 4
	SameMode = 8
	ALL = 15
	AllowDuringExiting = 16
	AllowOnlyOnce = 32
	EmptyCallstack = 64
	NoUserInteraction = 128
	AlwaysRunThroughTheQueue = 256
End Enum
