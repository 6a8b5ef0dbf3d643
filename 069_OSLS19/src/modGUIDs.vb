''' <summary>
''' Holds the assembly GUID as a fixed string constant.
''' </summary>
Friend Module modGUIDs
	Friend Const ASSEMBLY_GUID As String = "9D390437-5B29-41E7-9730-3F3B89710235"
End Module
