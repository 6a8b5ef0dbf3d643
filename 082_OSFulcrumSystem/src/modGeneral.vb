' Holds shared module-level state: the trace text file name and the project-wide goMouse
' reference.
Option Strict Off
Option Explicit On

Imports EldeLin

Module modGeneral

	Public Const VBTRACETXTFILE As String = "FulcrumSystem.txt"
	'////////////////////////////////////////////////////////////////////
	Friend goMouse As INSMouse

End Module
