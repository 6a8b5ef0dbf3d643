' Declares one Friend GUID string constant for use within this assembly.
Option Strict On
Option Explicit On

<CLSCompliant(False)> Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "EF5E64E8-33AD-4962-8C6A-A819BD7C93D0"

End Module
