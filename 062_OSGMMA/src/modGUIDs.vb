''' <summary>
''' Fixed GUID string that identifies the library assembly.
''' </summary>
Module modGUIDs
    ' Library assembly GUID
    Friend Const ASSEMBLY_GUID As String = "D5D38DA3-01C8-45B4-8477-3ED19B697D3E"
End Module
