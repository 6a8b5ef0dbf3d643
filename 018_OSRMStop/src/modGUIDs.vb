''' <summary>
''' Holds the assembly GUID as a constant visible only within this assembly.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "18FAE1C0-020D-4F3D-9436-D05AAE75672E"
End Module
