' Holds the assembly GUID as a constant visible only inside this assembly.
Option Explicit On
Option Strict On


Module modGUIDs

    ' assembly GUID
    Friend Const ASSEMBLY_GUID As String = "D89ED182-41F3-448F-AED4-B4C416CA4497"

End Module
