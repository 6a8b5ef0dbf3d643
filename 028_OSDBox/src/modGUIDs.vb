' Module: modGUIDs
'
' This module is where the assembly GUID is kept.
''' <summary>
''' Friend, so the GUID constant is visible only inside this assembly.
''' </summary>
Friend Module modGUIDs

    ' Assembly's GUID
    Friend Const ASSEMBLY_GUID As String = "92E1E8D8-20C3-4287-8E0F-31DABBDB0ECD"

End Module
