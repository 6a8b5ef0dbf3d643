''' <summary>
''' Project name, short name and namespace constants shared across the suite.
''' </summary>
Module modMain
    Friend Const PROJECT_NAME = "Rhino"
    Friend Const PROJECT_NAME_SHORT = "Rhino"
    Friend Const PROJECT_NAMESPACE = "OSRhino"
End Module
