''' <summary>
''' Holds the fixed GUID string that identifies this assembly.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID = "5637ACF4-435D-421D-A24A-51003C679E64"
End Module
