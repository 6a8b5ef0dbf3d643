''' <summary>
''' Holds one fixed GUID string as a Friend constant for the assembly.
''' </summary>
Module modGUIDs
	Friend Const ASSEMBLY_GUID As String = "F7BFBD5B-FD44-4FC9-8894-90FB4704320F"
End Module
