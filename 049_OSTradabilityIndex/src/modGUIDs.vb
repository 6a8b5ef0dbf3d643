''' <summary>
''' Holds the assembly identifier as a string without braces.
''' </summary>
Module modGUIDs

'   Assembly GUID.  Included here.
Friend Const ASSEMBLY_GUID As String = "07817CC9-C30A-4C33-B7F5-D07C7F329CE1"

End Module
