''' <summary>
''' Constants naming the project, its namespace and a fixed assembly GUID string.
''' </summary>
Module modGUIDs
    Friend Const PROJECT_NAME As String = "VBAParser"
    Friend Const PROJECT_NAME_SHORT As String = "VBAParser"
    Friend Const PROJECT_NAMESPACE As String = "AlbeRo"
    Friend Const ASSEMBLY_GUID As String = "D6B64EB7-06AD-4E5A-A49F-62933B9C0FD4"
End Module
