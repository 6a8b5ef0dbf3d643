''' <summary>
''' Holds the fixed GUID string that identifies this assembly.
''' </summary>
Module modGUIDs
    Public Const ASSEMBLY_GUID As String = "66511F1B-7348-40C4-B7FE-9B84F9CF270B"
End Module
