''' <summary>
''' Holds the assembly's GUID as a fixed string.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "630ADE08-3BAF-4AE2-8749-94BA763E1605"
End Module
