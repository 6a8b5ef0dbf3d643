' Declares the assembly GUID as a single friend string constant.
Option Strict On
Option Explicit On

Friend Module modGUIDs
	Friend Const [ASSEMBLY_GUID] As String = "C6F2EB5A-165A-4CF2-9E42-7CA3B508B922"
End Module
