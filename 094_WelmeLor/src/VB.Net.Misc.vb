''' <summary>
''' Holds project-wide name constants, and builds a key file path from the short project name.
''' </summary>
Module modMain

    ' The Name of the Project
    Friend Const PROJECT_NAME = "Systems Library"
    Friend Const PROJECT_NAME_SHORT = "Systems"
    Friend Const PROJECT_NAMESPACE = "WelmeLor"
    Friend Const PROJECT_ASSEMBLY_KEY = "Z:\VB60\Dlls\" & PROJECT_NAME_SHORT & ".snk"


End Module
