' Defines one Friend string constant holding the assembly GUID, without braces.
Option Explicit On
Option Strict On

Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "C4950DA4-D590-4627-8B03-FC9600DF1FD4"

End Module
