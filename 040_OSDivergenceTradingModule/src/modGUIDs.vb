''' <summary>
''' Holds the assembly's fixed GUID string as a friend constant.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID As String = "BF6A6EE3-9EC3-4F76-A7B3-B6E86FB1D219"
End Module
