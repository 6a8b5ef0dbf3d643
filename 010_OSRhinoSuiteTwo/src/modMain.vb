' Project name constants, visible only inside this assembly.
Option Explicit On

Friend Module modMain

    Friend Const PROJECT_NAME As String = "RhinoTwo"
    Friend Const PROJECT_NAME_SHORT As String = "RhinoTwo"
    Friend Const PROJECT_NAMESPACE As String = "OSRhinoTwo"
End Module
