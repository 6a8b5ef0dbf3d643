''' <summary>
''' Holds the assembly's fixed identifier string as a project-wide constant.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "9ECFA116-3D0D-4457-8F2A-B3F771FB451C"
End Module
