''' <summary>
''' Holds the assembly identifier string as a constant.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "7F196AF0-0F5D-400D-A0AF-8C07CC5A50BD"
End Module
