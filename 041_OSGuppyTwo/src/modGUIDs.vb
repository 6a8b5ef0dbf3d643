' Holds the assembly GUID string, matching the GuidAttribute in the assembly attributes.
Option Explicit On
Option Strict On

Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "1D23DBB0-B048-4023-81E9-E735687989A7"

End Module
