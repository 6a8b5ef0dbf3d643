Option Strict Off
Option Explicit On

''' <summary>
''' ASSEMBLY_GUID is Friend, so only code inside this assembly can read it.
''' </summary>
Module modGUIDs

	'----------------------------------------------------------------------
	'Important Note:
	'These GUIDs may NOT be modified once they have been published.
	'----------------------------------------------------------------------
	Friend Const ASSEMBLY_GUID As String = "E9C4FD23-E940-4791-AA17-DF88AF6A13DB"
End Module
