''' <summary>
''' Holds the assembly's fixed identifier string as a project constant.
''' </summary>
Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "573D1EF4-0AB4-4C55-B70F-84D284554756"
End Module
