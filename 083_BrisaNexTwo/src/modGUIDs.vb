''' <summary>
''' Holds one fixed GUID string constant, visible only inside this assembly.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "21F05E5C-0259-49D5-951C-3A524C214EC4"
End Module
