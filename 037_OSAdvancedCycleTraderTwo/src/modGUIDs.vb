' Holds one assembly-wide GUID string constant, visible only inside this project.
Option Strict On
Option Explicit On

Friend Module modGUIDs

    'Common GUIDs
    Friend Const ASSEMBLY_GUID As String = "4C3C5C93-B6ED-4991-9B96-BB8B693730AA"

End Module
