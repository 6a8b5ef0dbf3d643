''' <summary>
''' Holds the assembly GUID as a fixed string constant.
''' </summary>
Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "580B9781-47C3-4BC4-937B-75C38E6E8CA4"

End Module
