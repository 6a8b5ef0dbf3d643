''' <summary>
''' Holds the assembly's GUID as an uppercase string constant.
''' </summary>
Module modGUIDs
	Friend Const ASSEMBLY_GUID As String = "D0822D92-CA2B-4C0C-9323-673019A3C037" ' <- UPPERCASE please!
End Module
