''' <summary>
''' Friend, so the constant is visible only inside this assembly.
''' </summary>
Module modGUIDs

    'Assembly guid so that we can reset the control for every assembly change
    Friend Const ASSEMBLY_GUID As String = "8BD4278A-0760-4922-AB72-FF1B17E4EB7D"
End Module
